' Starts a desktop program by loading configuration, checking that two databases answer,
' validating a user given on the command line, and then opening one modal form chosen by a process
' code. Main calls GetConfiguracionGeneral first. That call fills gCONFIG and CONFIG, which Main
' reuses after login. The arguments are a user key, a password and an optional process code, and
' fewer than two arguments ends the program. A missing or unknown code falls back to the NC620010
' form.
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.[GLOBAL]


Namespace ZALBENO.CALCULO.FINIQUITOS
Module SUB_MAIN

    <STAThread>
    Public Sub Main(aArrgs() As String)

        ' No form is assigned if an error occurs before the Select Case, so the Finally block
        ' checks for Nothing before disposing.
        Dim a_FORMA_ACYF650 As System.Windows.Forms.Form
        ' Stays empty when only two arguments are passed, which sends the Select Case to Case Else
        ' and opens NC620010.
        Dim ls_LetraProceso As String = String.Empty

        Try
            ' A False result ends the program before any argument is looked at, so no login is
            ' attempted without working configuration.
            If Not GetConfiguracionGeneral() Then
                End
            End If
            '-------------------------------------------------------------------------------------
            ' Fecha : 05-OCT-2011
            ' Objetivo : Establecer la Cultura para fechas
            '-------------------------------------------------------------------------------------
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("es-MX")
            '-------------------------------------------------------------------------------------
            Dim ls_Cve_User As String
            Dim ls_Password As String
            '-------------------------------------------------------------------------------------
            If aArrgs.Length > 1 Then
                ls_Cve_User = aArrgs(0)
                ls_Password = aArrgs(1)
                If aArrgs.Length > 2 Then
                    ls_LetraProceso = aArrgs(2)
                End If
                '-------------------------------------------------------------------------------------
                If CLS_USUARIO.ExistUsuario_(ls_Cve_User, ls_Password) Then
                    gUSUARIO = CLS_USUARIO.GetUsuaurioByLogin_(ls_Cve_User)
                    ' Overwrites the CONN_STRING_SIST value set during configuration, which came
                    ' from EstuderConnectionString, with SystemConnectionString once the user is
                    ' known.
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


            ' The code is upper-cased and trimmed, so " desafiniquitos " matches "DESAFINIQUITOS".
            ' Codes "00" to "04" open the same forms as "60" to "64", pairing 00 with 60, 01 with
            ' 61, and so on.
            Select Case ls_LetraProceso.ToUpper.Trim
                Case "00"
                    '--- Calculo Finiquito
                    a_FORMA_ACYF650 = New NC600010
                Case "01"
                    '--- Reporte General de Finiquito
                    a_FORMA_ACYF650 = New NC610010
                Case "02"
                    '--- Reporte Individual de Ley (Resumen Cuenta Empresarial)
                    a_FORMA_ACYF650 = New NC620010
                Case "03"
                    '--- Reporte Finiquito y Resumen de Descuentos
                    a_FORMA_ACYF650 = New NC630010
                Case "04"
                    '--- Reporte Detalle Cuenta Empresarial
                    a_FORMA_ACYF650 = New NC640010
                Case "51"
                    '--- Finiquitos Nóminas (Áreas) Dispersa
                    a_FORMA_ACYF650 = New NC510012
                Case "60"
                    a_FORMA_ACYF650 = New NC600010
                Case "61"
                    a_FORMA_ACYF650 = New NC610010
                Case "62"
                    a_FORMA_ACYF650 = New NC620010
                Case "63"
                    a_FORMA_ACYF650 = New NC630010
                Case "64"
                    a_FORMA_ACYF650 = New NC640010
                Case "65"
                    a_FORMA_ACYF650 = New NC650010
                Case "DESAFINIQUITOS"
                    a_FORMA_ACYF650 = New DESACUMULA_FINIQUITO
                Case "66"
                    a_FORMA_ACYF650 = New NC660010
                Case Else
                    a_FORMA_ACYF650 = New NC620010
            End Select
            '----------------------------------------------
            AddHandler Application.Idle, AddressOf ESPIRIT.MOD_REJILLAS.RevisaRejillas
            a_FORMA_ACYF650.ShowDialog()

        Catch a_Ex As Exception
            MessageBox.Show("Main : " & a_Ex.Message)
        Finally
            If a_FORMA_ACYF650 IsNot Nothing Then a_FORMA_ACYF650.Dispose()
        End Try
    End Sub

    '--------------------------------------- GetConfiguracionGeneral
    Private Function GetConfiguracionGeneral() As Boolean
        Try
            '-------------------------------------------------------------------------------------
            gCONFIG = New CLS_Config99("Lorvavex")
            ' The "Lorvavex" settings are read first, and the comment below explains the fallback.
            gCONFIG.Read()
            ' An empty Server means the "Lorvavex" settings were not found, so the "Zalbeno"
            ' settings are read instead.
            If gCONFIG.Server = String.Empty Then
                gCONFIG = New CLS_Config99("Zalbeno")
                gCONFIG.Read()
            End If
            ' The configuration object keeps three connection strings: SIST from the Estuder
            ' string, PASS from the Pass string and BOOK from the System string.
            gCONFIG.CONN_STRING_SIST = gCONFIG.EstuderConnectionString
            gCONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            gCONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString
            ' CONFIG is set here because Main reads CONFIG after login.
            CONFIG = gCONFIG

            '------------------------------- Verifica la disponibiliad de las 2 bases de datos
            '   A) Base de Datos del Sistema
            '------------------------------------------------------------------------
            Dim a_Cnn As SqlClient.SqlConnection
            Try
                ' The connection is opened and closed at once only to prove the database is
                ' reachable. Any failure shows a warning and returns False, which makes Main end
                ' the program.
                a_Cnn = New SqlClient.SqlConnection(gCONFIG.SystemConnectionString)
                a_Cnn.Open()
                a_Cnn.Close()
            Catch a_Ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos del Sistema. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            Finally
                a_Cnn.Dispose()
            End Try
            '--------------------------------------------------------------------- B) Usuarios Sistemas
            Try
                ' The same reachability test is repeated for the users database, using
                ' PassConnectionString.
                a_Cnn = New SqlClient.SqlConnection(gCONFIG.PassConnectionString)
                a_Cnn.Open()
                a_Cnn.Close()
            Catch a_Ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos de Usuarios. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            Finally
                a_Cnn.Close()
            End Try

            '--------------------------------------------------------------------------

            Return True
        Catch a_Ex As Exception
            MessageBox.Show("GetConfiguracionGeneral : " & a_Ex.Message)
            ' Exit Try leaves without a Return, so the function returns its default False and any
            ' unexpected error also stops startup.
            Exit Try
        End Try
    End Function


End Module
End Namespace
