' Starts the program: it loads configuration, checks that two databases can be opened, validates
' the user from the command line and opens the form picked by the process key. Main calls
' GetConfiguracionGeneral first, which fills the shared gCONFIG and CONFIG objects with connection
' strings. Login then resolves gUSUARIO and copies CONFIG back into gCONFIG. Failed configuration,
' a failed login or wrong arguments show a message box and end the process before any form is
' created.
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports System.Data.SqlClient
''' <summary>
''' Principal clase del sistema
''' </summary>
Module SUB_MAIN
    ''' <summary>
    ''' Procedimiento principal invocado desde Zalbeno 
    ''' </summary>
    ''' <param name="aArrgs">Argumentos con el usuario y contraseña</param>
    <STAThread()> _
    Sub Main(ByVal aArrgs() As String)
        Dim mmForm As Form = Nothing
        ' Stays empty when only user and password are passed, so the Select falls to Case Else and
        ' Form1 opens.
        Dim mmClaveProceso As String = String.Empty
        Try
            ' End stops the whole process at once, so no form is created when the configuration or
            ' a database check fails.
            If Not GetConfiguracionGeneral() Then End
            CONFIG.CLAVE_SISTEMA = "ESTUDER"
            ' Arguments are user, password and an optional process key. A single argument gets
            ' the invalid-arguments message.
            If aArrgs.Length > 1 Then
                Dim mmClaveUsuario As String = aArrgs(0)
                Dim mmClavePass As String = aArrgs(1)
                If aArrgs.Length > 2 Then
                    mmClaveProceso = aArrgs(2)
                End If
                If CLS_USUARIO.ExistUsuario_(mmClaveUsuario, mmClavePass) Then
                    gUSUARIO = CLS_USUARIO.GetUsuaurioByLogin_(mmClaveUsuario)
                    ' Replaces the Estuder connection string set during configuration with the
                    ' system one for the logged-in session.
                    CONFIG.CONN_STRING_SIST = CONFIG.SystemConnectionString
                    gCONFIG = CONFIG
                Else
                    MessageBox.Show("Usuario NO registrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End
                End If
            Else
                MessageBox.Show("Argumentos invalidos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If

            ' Keys are compared trimmed and uppercased, so " 06 " picks Form6. Any key not listed,
            ' including the empty default, opens Form1.
            Select Case mmClaveProceso.ToUpper.Trim
                Case "01" : mmForm = New Form11
                Case "02" ' Form4 no está en ninguna parte y no se sabe qué hace: la clave no abre nada.
                Case "06" : mmForm = New Form6
                Case "08" : mmForm = New Form12
                Case Else : mmForm = New Form1
            End Select
            mmForm.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("Main : " & ex.Message)
        Finally
            ' Runs whether ShowDialog returned normally or an exception was caught.
            If mmForm IsNot Nothing Then mmForm.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Obtiene informacion del archivo de configuracion
    ''' </summary>
    Private Function GetConfiguracionGeneral() As Boolean
        Dim mmConn As SqlConnection = Nothing
        Try
            gCONFIG = New CLS_Config99("Lorvavex")
            gCONFIG.Read()

            ' Only an empty Server switches to the Zalbeno configuration.
            If gCONFIG.Server = "" Then
                gCONFIG = New CLS_Config99("Zalbeno")
                gCONFIG.Read()
            End If

            ' Fills the session slots so that the system slot holds the Estuder string, the pass
            ' slot the user-database string and the book slot the system string.
            gCONFIG.CONN_STRING_SIST = gCONFIG.EstuderConnectionString
            gCONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            gCONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString

            CONFIG = gCONFIG

            Try
                ' Opens and closes the connection at once only to prove the system database is
                ' reachable. A failure returns False and Main ends.
                mmConn = New SqlConnection(gCONFIG.SystemConnectionString)
                mmConn.Open()
                mmConn.Close()
            Catch ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos del Sistema. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            Finally
                If mmConn IsNot Nothing Then mmConn.Dispose()
            End Try
            Try

                mmConn = New SqlConnection(gCONFIG.PassConnectionString)
                mmConn.Open()
                mmConn.Close()

            Catch ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos de Usuarios. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            Finally
                mmConn.Close()
            End Try
            Return True
        Catch ex As Exception
            ' Any other error shows its message, and the function then reaches its end without a
            ' Return, yielding the default False so Main ends.
            MessageBox.Show("GetConfiguracionGeneral : " & ex.Message)
        End Try
    End Function

End Module
