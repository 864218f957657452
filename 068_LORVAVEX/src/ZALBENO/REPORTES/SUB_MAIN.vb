Imports System.Threading
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.PROCNASA.BusinessLayer

Imports System.Data.SqlClient
Imports System.Globalization
' Formas que abre este lanzador y están en 068 (ESPIRIT.REPORTES), 069 (REPRH) y 062 (REP_BRISAVAN).
Imports LORVAVEX.ESPIRIT.REPORTES
Imports LORVAVEX.ESPIRIT.REPRH
Imports LORVAVEX.ZALBENO.REPRH
Imports REP_BRISAVAN.ZALBENO.REP_BRISAVAN

Namespace ZALBENO.REPORTES
Module SUB_MAIN

    <STAThread()>
    Public Sub Main(ByVal aArrgs() As String)

        ' LRF stays Nothing unless a case below assigns it. Both the show step and the Finally
        ' check for that.
        Dim LRF As Form

        Dim REPORTE As String = String.Empty
        Dim mCLAVE_SISTEMS As String = "ESTUDER"

        Try

            ' End stops the process here, before any form exists, so there is nothing to dispose.
            If Not GetConfiguracionGeneral() Then
                End
            End If

            ' The culture is set on this thread, and the report form runs on it, so that form uses
            ' es-MX formatting.
            Thread.CurrentThread.CurrentCulture = New CultureInfo("es-MX")

            ' This must come after GetConfiguracionGeneral, because that function assigns a new
            ' object to [GLOBAL].CONFIG. A value set earlier would be lost.
            [GLOBAL].CONFIG.CLAVE_SISTEMA = mCLAVE_SISTEMS

            If aArrgs.Length > 1 Then

                Dim mLOGIN = aArrgs(0)
                ' Both login and password are required; a lone argument gets the message below.
                Dim mPASS = aArrgs(1)

                If aArrgs.Length > 2 Then
                    REPORTE = aArrgs(2)
                End If


                If CLS_USUARIO.ExistUsuario_(mLOGIN, mPASS) Then

                    gUSUARIO = CLS_USUARIO.GetUsuaurioByLogin_(mLOGIN)

                    ' This replaces the connection string that GetConfiguracionGeneral put in
                    ' CONN_STRING_SIST. It happens only after the login check, so the check itself
                    ' runs with the earlier value.
                    [GLOBAL].CONFIG.CONN_STRING_SIST = [GLOBAL].CONFIG.SystemConnectionString

                    ' This keeps gCONFIG and [GLOBAL].CONFIG pointing at the same object after the
                    ' connection string change.
                    gCONFIG = [GLOBAL].CONFIG

                Else
                    ' An unknown login or wrong password ends the process before a report is
                    ' chosen.
                    MessageBox.Show("Usuario NO registrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End
                End If

            Else
                ' Execution goes on after this message. REPORTE stays empty, no case matches, LRF
                ' stays Nothing, and Main returns without opening a screen.
                MessageBox.Show("Argumentos invalidos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            ' Codes are compared after uppercasing and trimming, so " 9j1 " selects the "9J1"
            ' case. Each case matches the whole string, so "8N1" never falls into "8N".
            ' Las líneas comentadas nombran formas que no existen en ninguna parte (README, "Left out of the build"): esas claves no abren nada.
            Select Case REPORTE.ToUpper.Trim

                ' "00" is accepted but opens nothing, the same as any unknown code.
                Case "00"

                Case "01"
                    LRF = New NR710010

                Case "02"
                    LRF = New NR720010

                Case "03"
                    LRF = New NR730010

                Case "04"
                    LRF = New NR740010

                Case "05"
                    LRF = New NR750010 With {.Operacion_Origen = "N"}

                Case "06" 'VEHICULOS
                    ' LRF = New NR760010

                Case "07"

                    ' LRF = New NR770010

                Case "08"
                    ' LRF = New NR780010

                Case "09"

                    LRF = New NR790011

                Case "10"
                    LRF = New NR800010

                Case "11"
                    ' LRF = New NR810010

                Case "12"
                    LRF = New NR820010

                Case "13"
                    ' LRF = New NR830010

                Case "14"

                    LRF = New NR840010

                Case "15"
                    ' LRF = New NR850010

                Case "16"

                    LRF = New NR7A0010

                Case "17"
                    ' LRF = New NR860010

                Case "17A"
                    LRF = New NR170010


                Case "18"
                    ' LRF = New NR881010

                Case "50"    ' ORDENES MARITIMO
                    LRF = New NR500010
                Case "60"
                    LRF = New NR600010

                Case "62"    ' INVENTARIO CALIBRACION
                    ' LRF = New NR620010


                Case "63"
                    ' LRF = New NR630010

                Case "65"
                    ' LRF = New NR650010


                Case "66"
                    ' LRF = New NR660010


                Case "67"
                    ' LRF = New NR671010

                Case "68"
                    ' LRF = New NR680010

                Case "69"
                    ' LRF = New NR690010


                Case "7B"
                    ' LRF = New NR7B0010

                Case "7C"
                    LRF = New NR7C0010

                Case "7O"
                    ' LRF = New NR7O0010

                Case "7Q"
                    ' LRF = New NR7Q0010
                Case "7R"
                    ' LRF = New NR7R0010

                Case "85" ' ORDEN Y FACTURAS
                    LRF = New NR850015

                Case "87"
                    LRF = New NR870010

                Case "871"
                    ' LRF = New NR870011

                Case "87.12"
                    ' LRF = New NR870012
                Case "873"
                    LRF = New NR870013


                Case "88"
                    LRF = New NR880010

                Case "89"
                    LRF = New NR890010

                Case "8A"
                    ' LRF = New NR8A0010

                Case "8B"
                    LRF = New NR8B0010

                Case "8C"
                    ' LRF = New NR8C0010

                Case "8D"
                    ' LRF = New NR8D0010

                Case "8E"
                    ' LRF = New NR8E0010

                Case "8F"
                    LRF = New NR8F0011

                Case "8G"
                    LRF = New NR8G0010

                Case "8H"
                    ' LRF = New NR8H0011

                Case "8I"
                    ' LRF = New NR8I0010

                Case "8J"
                    ' LRF = New NR8J0010

                Case "8K"
                    ' LRF = New NR8K0010

                Case "8L"
                    ' LRF = New NR8L0010

                Case "8M"
                    LRF = New NR8M0010
                Case "8N"
                    ' LRF = New NR8N0010
                Case "8N1"
                    ' LRF = New NR8N0011
                Case "8O"
                    ' LRF = New NR8O0010


                Case "8P"
                    ' LRF = New NR8P0010

                Case "8Q"
                    ' LRF = New NR8Q0010
                Case "8QF"
                    ' LRF = New NR8Q0020

                Case "8S"
                    ' LRF = New NR8S0010

                Case "8U"
                    ' LRF = New NR8U0010

                Case "8W"
                    ' LRF = New NR8W0010

                Case "8X"
                    ' LRF = New NR8X0011

                Case "8Y"
                    ' LRF = New NR8Y0010

                Case "8Z"
                    ' LRF = New NR8Z0010

                Case "90"
                    LRF = New NR900010

                Case "91"
                    LRF = New NR910010

                Case "92"
                    LRF = New NR920010


                Case "93"
                    LRF = New NR930010

                Case "94"
                    LRF = New NR940010

                Case "95"
                    LRF = New NR950010


                Case "96"
                    LRF = New NR960010

                Case "97"
                    LRF = New NR970010
                Case "971"
                    ' LRF = New NR971010

                Case "98"
                    LRF = New NR980010

                Case "99"
                    LRF = New NR990010

                Case "9A"
                    ' LRF = New NR9A0010

                Case "9B"
                    ' LRF = New NR9B0010

                Case "9C"
                    ' LRF = New NR9C0010
                Case "9C1"
                    LRF = New NR9C0011

                Case "9D"   ' INVENTARIO CAJAS CHICAS
                    ' LRF = New NR9D0010

                Case "9E"
                    ' LRF = New NR9E0010

                Case "9F" 'ARTICULOS POR SITIOS
                    LRF = New NR9F0010

                Case "9G"
                    ' LRF = New NR9G0010

                Case "9H"
                    ' LRF = New NR9H0010

                Case "9I"
                    LRF = New NR9I0010

                Case "9J"
                    ' LRF = New NR9J0010
                Case "9J1"
                    LRF = New NR9J0011
                Case "9J2"
                    LRF = New NR9J0012
                Case "9J4"
                    ' LRF = New NR9J0014

                Case "9K"
                    ' LRF = New NR9K0010

                Case "9L"
                    ' LRF = New NR9L0010

                Case "9N"
                    LRF = New NR9N0010

                Case "9O"
                    LRF = New NR9O0011

                Case "9P"
                    ' LRF = New NR9P0010

                Case "9Q"
                    LRF = New NR9Q0010

                Case "9R"
                    ' LRF = New NR9R0010

                Case "9S"
                    LRF = New NR9S0010

                Case "9T"
                    LRF = New NR9T0010

                Case "9U"
                    ' LRF = New NR9U0010

                Case "9V"
                    LRF = New NR9V0010
                Case "9V1"
                    ' LRF = New NR9V0011
                Case "9V2"
                    ' LRF = New NR9V0012


                Case "9W"
                    LRF = New NR9W0011

                Case "9X"
                    LRF = New NR9X0010

                Case "9Y"
                    ' LRF = New NR9Y0010

                Case "9Z"
                    LRF = New NR9Z0010

                Case "8A1"
                    ' LRF = New NR8A10010

                Case "9A1"
                    ' LRF = New NR9A10010

                Case "8A2"
                    ' LRF = New NR8A20010

                Case "CON"
                    ' LRF = New CONTRATOS

                Case "7P"
                    ' LRF = New NR7P0010

                    'UNIDADES VEHICULARES
                Case "7B1"
                    ' LRF = New NR7B0011


                Case "9A11"
                    LRF = New NR9A0011

                Case "9A2"
                    ' LRF = New NR9A0012

                Case "8B1"
                    ' LRF = New NR8B0011

                Case "8Z1"
                    ' LRF = New NR8Z0011

                    'REQUISICIONES DE COMPRA
                Case "NR10"
                    LRF = New ESPIRIT.REPORTES.NR100010

                Case "NR11"
                    LRF = New NR110010

                Case "NR12"
                    LRF = New NR120010

                Case "NR13"
                    LRF = New NR130010

                Case "NR14"
                    LRF = New NR140010

                Case "NR15"
                    LRF = New NR150010

                Case "35"
                    LRF = New RC350010

                Case "NR16" ' ASIGNACION POR CONTRATO
                    LRF = New NR160010

                Case "9V0" ' NUMERO LLAMADAS
                    LRF = New NR9V1010

            End Select

            If LRF IsNot Nothing Then
                AddHandler Application.Idle, AddressOf Global.LORVAVEX.ESPIRIT.MOD_REJILLAS.RevisaRejillas
                ' ShowDialog runs its own message loop and blocks until the form closes. Main then
                ' ends and the process exits.
                LRF.ShowDialog()
            End If


        Catch ex As Exception
            MessageBox.Show("Main : " & ex.Message)
        Finally

            ' This runs after the dialog closes or after an exception, so the form is released on
            ' both paths.
            If Not LRF Is Nothing Then
                LRF.Dispose()
            End If

        End Try

    End Sub


    ''' <summary>
    ''' Returns True only when both the system database and the user database can be opened. If the
    ''' settings cannot be loaded, it shows the message and returns the default, False.
    ''' </summary>
    Private Function GetConfiguracionGeneral() As Boolean

        Dim Cone As SqlConnection

        Try

            ' The "Lorvavex" settings are tried first. An empty Server value makes the code fall
            ' back to "Zalbeno".
            gCONFIG = New CLS_Config99("Lorvavex")

            gCONFIG.Read()

            If gCONFIG.Server = String.Empty Then
                gCONFIG = New CLS_Config99("Zalbeno")
                gCONFIG.Read()
            End If


            ' CONN_STRING_SIST starts with the Estuder connection string. Main replaces it after a
            ' successful login.
            gCONFIG.CONN_STRING_SIST = gCONFIG.EstuderConnectionString
            gCONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            gCONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString

            ' This is shared through [GLOBAL].CONFIG, so later code sees the same settings object
            ' that was read here.
            [GLOBAL].CONFIG = gCONFIG

            Try
                ' The connection is opened and closed only to prove the server can be reached.
                ' Nothing is read from it.
                Cone = New SqlConnection(gCONFIG.SystemConnectionString)
                Cone.Open()
                Cone.Close()

            Catch ex As Exception

                MessageBox.Show("No se encuentra disponible la Base de Datos del Sistema. Consulte con su " _
                                 & "administrador de sistemas", _
                                "Presione el boton para continuar", _
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)

                ' The Finally below still runs before this value is returned.
                Return False

            Finally
                Cone.Dispose()

            End Try

            Try

                ' The user database is checked only after the system database has passed. The
                ' first failure stops the checks and shows its own message.
                Cone = New SqlConnection(gCONFIG.PassConnectionString)
                Cone.Open()
                Cone.Close()

            Catch ex As Exception

                MessageBox.Show("No se encuentra disponible la Base de Datos de Usuarios. Consulte con su " _
                                & "administrador de sistemas", _
                                "Presione el boton para continuar", _
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)


                Return False

            Finally
                Cone.Close()

            End Try

            Return True

        Catch ex As Exception
            MessageBox.Show("GetConfiguracionGeneral : " & ex.Message)
        End Try

    End Function

End Module
End Namespace
