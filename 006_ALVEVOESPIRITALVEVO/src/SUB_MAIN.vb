' Starts the program: loads configuration, checks that both databases answer, authenticates the
' user named on the command line and opens the report form chosen by the third argument.
' GetConfiguracionGeneral must succeed first, since it fills the connection strings in both global
' configuration objects that later calls read. Each failed check shows a message and stops the
' program.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.PROCNASA.GLOBAL
Module SUB_MAIN

    Sub Main(ByVal aArrgs() As String)
        Dim Form As Form
        Dim lsINFORME As String = String.Empty
        Try

            ' End stops the process at once, so no form opens when configuration or a database
            ' check fails.
            If Not SUB_MAIN.GetConfiguracionGeneral() Then End

            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CLAVE_SISTEMA = "ESTUDER"

            Dim lsUSUARIO As String
            Dim lsCLAVE As String

            ' At least two arguments are read. With fewer, the arguments are invalid.
            If aArrgs.Length > 1 Then
                lsUSUARIO = aArrgs(0)
                lsCLAVE = aArrgs(1)
                ' The third argument is optional; e.g. user, password, "47" opens NC470010, while
                ' two arguments leave lsINFORME empty.
                If aArrgs.Length > 2 Then lsINFORME = aArrgs(2)

                If CLS_USUARIO.ExistUsuario_(lsUSUARIO, lsCLAVE) Then
                    ' gUSUARIO is set only after ExistUsuario_ accepts the user and password pair.
                    LORVAVEX.ESPIRIT.MOD_GLOBAL.gUSUARIO = CLS_USUARIO.GetUsuaurioByLogin_(lsUSUARIO)
                Else
                    MessageBox.Show("Usuario NO registrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End
                End If
            Else
                MessageBox.Show("Argumentos invalidos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If

            ' Trim and ToUpper let an argument such as " 47 " match; only 45 and 47 assign Form.
            Select Case lsINFORME.ToUpper().Trim()
                Case "45"
                    Form = New NC450010()
                Case "47"
                    Form = New NC470010()
            End Select

            Form.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("Main : " & ex.Message)
        Finally
            ' Disposal runs on both the normal and the error path, once the modal dialog has
            ' returned.
            If Form IsNot Nothing Then Form.Dispose()
        End Try
    End Sub

    Private Function GetConfiguracionGeneral() As Boolean
        Try

            LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.Read()
            ' BOOK reuses the system connection string in both configuration objects; only PASS
            ' points to the user database.
            LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_SIST = LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.SystemConnectionString
            LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_PASS = LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.PassConnectionString
            LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_BOOK = LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.SystemConnectionString


            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_SIST = LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.SystemConnectionString
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_PASS = LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.PassConnectionString
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_BOOK = LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.SystemConnectionString


            Dim conn As SqlConnection
            Try
                ' Opening and closing is only a reachability probe; the Return False inside Catch
                ' still runs Finally before leaving.
                conn = New SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.SystemConnectionString)
                conn.Open()
                conn.Close()
            Catch ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos del Sistema. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            Finally
                conn.Dispose()
            End Try


            Try
                conn = New SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.PassConnectionString)
                conn.Open()
                conn.Close()
            Catch ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos de Usuarios. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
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
