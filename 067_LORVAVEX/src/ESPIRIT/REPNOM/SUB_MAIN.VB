Imports LORVAVEX.PROCNASA.USUARIO
Imports System.Threading
Imports System.Globalization
Imports LORVAVEX.PROCNASA.Classes
Imports System.Reflection
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports System.Data.SqlClient


Namespace ESPIRIT.REPNOM
Module SUB_MAIN

    'Menu: SUB_MAIN
    'Objetivo: Llamar a los diferentes formularios del sistema
    <STAThread()>
    Public Sub Main(ByVal aArrgs() As String)
        Dim ND As String = String.Empty
        Try
            If GetConfiguracionGeneral() = False Then End

            'Configuración de la cultura que maneja el sistema
            Thread.CurrentThread.CurrentCulture = New CultureInfo("es-MX")

            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CLAVE_SISTEMA = "ESTUDER"
            'Verificación de los datos enviados por la aplicación
            If aArrgs.Length > 1 Then


                Dim nLOGIN As String = aArrgs(0)
                Dim nPWORD As String = aArrgs(1)
                If aArrgs.Length > 2 Then
                    ND = aArrgs(2)
                End If

                If CLS_USUARIO.ExistUsuario_(nLOGIN, nPWORD) = True Then


                    gUSUARIO = CLS_USUARIO.GetUsuaurioByLogin_(nLOGIN)


                    LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_SIST = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
                    gCONFIG = LORVAVEX.PROCNASA.GLOBAL.CONFIG
                Else
                    MessageBox.Show("Usuario NO registrado", "Presione el botón para continuar", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                    End
                End If
            Else

                MessageBox.Show("Argumentos invalidos", "Presione el botón para continuar", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End If

            'Asignar programas de acuerdo a las clave de operación
            Dim nOPERACION As String = ND.ToUpper.Trim
            AddHandler Application.Idle, AddressOf Global.LORVAVEX.ESPIRIT.MOD_REJILLAS.RevisaRejillas
            Select Case nOPERACION
                Case "01" : Dim objND1 As New NR710010 : objND1.ShowDialog() : objND1.Dispose()
                Case "05" : Dim objND2 As New NR750010 : objND2.Operacion_Origen = "N" : objND2.ShowDialog() : objND2.Dispose()
                Case "05A" : Dim objND2A As New NR750010 : objND2A.Operacion_Origen = "F" : objND2A.ShowDialog() : objND2A.Dispose()
                Case "09" : Dim objND00 As New NR790011 : objND00.ShowDialog() : objND00.Dispose()
                Case "10" : Dim objND3 As New NR800010 : objND3.ShowDialog() : objND3.Dispose()
                Case "16" : Dim objND2 As New NR7A0010 : objND2.ShowDialog() : objND2.Dispose()
                Case "72" : Dim objND4 As New NR720010 : objND4.ShowDialog() : objND4.Dispose()
                Case "73" : Dim objND5 As New LORVAVEX.NR730011 : objND5.ShowDialog() : objND5.Dispose()
                Case "74" : Dim objND2 As New NR740010 : objND2.ShowDialog() : objND2.Dispose()
                Case "8D" : Dim objND9 As New NR8D0011 : objND9.ShowDialog() : objND9.Dispose()
                Case "84" : Dim objND8 As New NR840010 : objND8.ShowDialog() : objND8.Dispose()
                Case "85" : Dim objND6 As New NR850015 : objND6.ShowDialog() : objND6.Dispose()
                Case "86" : Dim objND8 As New NR850016 : objND8.Operacion_Origen = "N" : objND8.ShowDialog() : objND8.Dispose()
                Case "86A" : Dim objND8 As New NR850016 : objND8.Operacion_Origen = "F" : objND8.ShowDialog() : objND8.Dispose()
                Case "86B" : Dim objND8 As New NR850019 : objND8.Operacion_Origen = "N" : objND8.ShowDialog() : objND8.Dispose()
                Case "873" : Dim nr87 As New NR87A013 : nr87.Operacion_Origen = "N" : nr87.ShowDialog() : nr87.Dispose()
                Case "874" : Dim nr87 As New NR87A013 : nr87.Operacion_Origen = "F" : nr87.ShowDialog() : nr87.Dispose()
                Case "88" : Dim objND8 As New NR880010 : objND8.ShowDialog() : objND8.Dispose()
                Case "89" : Dim objND7 As New NR890010 : objND7.ShowDialog() : objND7.Dispose()
                Case "90" : Dim objND10 As New NR900010 : objND10.ShowDialog() : objND10.Dispose()
                Case "91" : Dim objND11 As New NR910010 : objND11.ShowDialog() : objND11.Dispose()
                Case "92" : Dim objND12 As New NR920010 : objND12.ShowDialog() : objND12.Dispose()
                Case "922" : Dim objND12 As New NR920012 : objND12.ShowDialog() : objND12.Dispose()
                Case "93" : Dim objND13 As New NR930010 : objND13.ShowDialog() : objND13.Dispose()
                Case "94" : Dim objND13 As New NR940010 : objND13.ShowDialog() : objND13.Dispose()
                Case "95" : Dim objND14 As New NR950010 : objND14.ShowDialog() : objND14.Dispose()
                Case "96" : Dim objND15 As New NR960010 : objND15.ShowDialog() : objND15.Dispose()
                Case "97" : Dim objND16 As New NR970010 : objND16.ShowDialog() : objND16.Dispose()
                Case "98" : Dim objND17 As New NR980010 : objND17.ShowDialog() : objND17.Dispose()
                Case "99" : Dim objND17 As New NR990010 : objND17.ShowDialog() : objND17.Dispose()
                Case "993" : Dim objND17 As New NR990013 : objND17.ShowDialog() : objND17.Dispose()
                Case "995" : Dim objND17 As New NR990015 : objND17.ShowDialog() : objND17.Dispose()
                Case "997" : Dim objND17 As New NR990017 : objND17.ShowDialog() : objND17.Dispose()
                Case "9V0" : Dim objND17 As New NR9V1010 : objND17.ShowDialog() : objND17.Dispose()
                Case "9W" : Dim objND17 As New NR9W0013 : objND17.ShowDialog() : objND17.Dispose()
                Case "9W2" : Dim objND17 As New NR9W0012 : objND17.ShowDialog() : objND17.Dispose()
                Case "9J2" : Dim objND17 As New NR9J0012 : objND17.ShowDialog() : objND17.Dispose()
                Case "9Q" : Dim objND17 As New NR9Q0010 : objND17.ShowDialog() : objND17.Dispose()
                Case "9S" : Dim objND17 As New NR9S0010 : objND17.ShowDialog() : objND17.Dispose()
                Case "9Z" : Dim objND17 As New NR9Z0010 : objND17.ShowDialog() : objND17.Dispose()
                Case "NR11" : Dim objND11 As New NR110010 : objND11.ShowDialog() : objND11.Dispose()
                Case Else : MessageBox.Show("Parametro : " & ND.ToUpper.Trim & " no definido.", "Presione el boton para continuar", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End Select
        Catch ex As Exception
            MessageBox.Show("Main : " & ex.Message)
        Finally

        End Try

    End Sub

    Private Function GetConfiguracionGeneral() As Boolean
        Try
            ' ==CONFIGURACION GENERAL==================================================================================================
            'Objetivo: Definir los valores generales de configuración que serán utilizados para conectarse tanto con 
            '          las bases de datos que tienen la información de los usuarios del sistema, así como con las bases
            '          de datos del sistema contable el cual puede tener una o varias empresas
            '==========================================================================================================================

            gCONFIG = New CLS_Config99("Lorvavex")
            gCONFIG.Read()

            If gCONFIG.Server = String.Empty Then
                gCONFIG = New CLS_Config99("Espirit")
                gCONFIG.Read()
            End If


            gCONFIG.CONN_STRING_SIST = gCONFIG.EstuderConnectionString
            gCONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            gCONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString

            LORVAVEX.PROCNASA.GLOBAL.CONFIG = gCONFIG


            'Antes de cargar la ventana se requiere verificar que las bases de datos que contienen la 
            'información de los usuarios y usuarios-empresa, se encuentran disponibles
            'ESTUDER
            Dim oCNpass As SqlConnection = Nothing

            Try
                oCNpass = New SqlConnection(gCONFIG.SystemConnectionString)

                oCNpass.Open()

                oCNpass.Close()

            Catch ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos del Sistema. Consulte con su administrador de sistemas", "Presione el boton para continuar", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                Return False
            Finally
                If oCNpass IsNot Nothing Then oCNpass.Dispose()
            End Try

            'BASEPASSCENTRAL
            Try
                oCNpass = New SqlConnection(gCONFIG.PassConnectionString)

                oCNpass.Open()

                oCNpass.Close()

            Catch ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos de Usuarios. Consulte con su administrador de sistemas", "Presione el boton para continuar", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                Return False
            Finally
                oCNpass.Close()

            End Try

            Return True
        Catch ex As Exception
            MessageBox.Show("GetConfiguracionGeneral : " & ex.Message)
            Return False
        End Try
    End Function

End Module
End Namespace
