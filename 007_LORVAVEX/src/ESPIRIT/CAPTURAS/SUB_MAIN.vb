Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Threading
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.PROCNASA.BusinessLayer

Namespace ESPIRIT.CAPTURAS
''' <summary>
''' Entrada de CAPTURAS.exe: CAPTURAS.exe usuario contraseña [clave] (las claves de los renglones de menú de 014;
''' sin clave, el ABC de trabajadores).
''' </summary>
Module SUB_MAIN

    <STAThread()>
    Public Sub Main(ByVal aArrgs() As String)
        Dim LRF As Form
        Try
            If Not GetConfiguracionGeneral() Then End
            Thread.CurrentThread.CurrentCulture = New CultureInfo("es-MX")
            If aArrgs.Length < 2 Then
                MessageBox.Show("Argumentos invalidos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If Not CLS_USUARIO.ExistUsuario_(aArrgs(0), aArrgs(1)) Then
                MessageBox.Show("Usuario NO registrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If
            gUSUARIO = CLS_USUARIO.GetUsuaurioByLogin_(aArrgs(0))
            [GLOBAL].CONFIG.CONN_STRING_SIST = [GLOBAL].CONFIG.SystemConnectionString
            gCONFIG = [GLOBAL].CONFIG

            Select Case If(aArrgs.Length > 2, aArrgs(2), "").ToUpper.Trim
                Case "" : LRF = New NC100010
                Case "30" : LRF = New NC300010
                Case "P20" : LRF = New NP200011
                    ' Las demás claves del menú (51, 52, 56, 57, 58, 59, ...) abren pantallas de lista que no están aquí.
            End Select
            If LRF IsNot Nothing Then LRF.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("Main : " & ex.Message)
        Finally
            If LRF IsNot Nothing Then LRF.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Lee la configuración y prueba las bases del sistema y de usuarios; False si alguna no responde.
    ''' </summary>
    Private Function GetConfiguracionGeneral() As Boolean
        Try
            gCONFIG = New CLS_Config99("Lorvavex")
            gCONFIG.Read()
            If gCONFIG.Server = String.Empty Then
                gCONFIG = New CLS_Config99("Zalbeno")
                gCONFIG.Read()
            End If
            gCONFIG.CONN_STRING_SIST = gCONFIG.EstuderConnectionString
            gCONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            gCONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString
            [GLOBAL].CONFIG = gCONFIG
            [GLOBAL].CONFIG.CLAVE_SISTEMA = "ESTUDER"
            For Each Base In {({gCONFIG.SystemConnectionString, "del Sistema"}), ({gCONFIG.PassConnectionString, "de Usuarios"})}
                Try
                    Using Cone As New SqlConnection(Base(0))
                        Cone.Open()
                    End Using
                Catch ex As Exception
                    MessageBox.Show("No se encuentra disponible la Base de Datos " & Base(1) & ". Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End Try
            Next
            Return True
        Catch ex As Exception
            MessageBox.Show("GetConfiguracionGeneral : " & ex.Message)
        End Try
    End Function

End Module
End Namespace
