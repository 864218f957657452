' Starts the reports program by loading the general configuration, checking that the system and
' user databases can be opened, and setting the es-MX culture. It then opens one report form,
' chosen by the first command-line argument, as a modal dialog. GetConfiguracionGeneral must
' succeed first because it fills the connection strings held in gCONFIG and CONFIG.
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.PROCNASA.GLOBAL
Imports System.Data.SqlClient

Module SUB_MAIN

    <STAThread()>
    Sub Main(aArrgs As String())


        Dim frmReport As System.Windows.Forms.Form
        Dim Argument01 As String = System.String.Empty

        ' BUSCAR ARCHIVO DE CONFIGURACION GENERAL 
        ' OBJENER CONFIGURACION GENERAL, GLOBAL, ETC.
        Try

            ' A False result means a database could not be opened or an exception occurred, and
            ' End stops the program before any form is built.
            If GetConfiguracionGeneral() = False Then
                End
            End If

            ' This is set after the configuration load, so dates and numbers in the forms are
            ' formatted as es-MX.
            System.Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-MX")

            If aArrgs.Length > 0 Then Argument01 = aArrgs(0)

            ' Trimming and upper-casing normalize the code, so " 03 " selects NR9A0010; an empty
            ' or unknown value opens Promociones.
            Select Case Argument01.ToUpper.Trim
                Case "01"
                    frmReport = New Promociones
                Case "02"
                    frmReport = New Extras
                Case "03"
                    frmReport = New NR9A0010
                Case "04"
                    frmReport = New NR9A0011
                Case "05"
                    frmReport = New NR9X0010
                Case Else
                    frmReport = New Promociones
            End Select

            frmReport.ShowDialog()

        Catch ex As System.Exception
            MessageBox.Show("Main : " + ex.Message)
        Finally
            ' frmReport stays Nothing if an exception is thrown before a form is created.
            If frmReport IsNot Nothing Then
                frmReport.Dispose()
            End If
        End Try

    End Sub


    Private Function GetConfiguracionGeneral() As Boolean

        Dim lConn As SqlConnection

        Try

            gCONFIG.Read()
            gCONFIG.CONN_STRING_SIST = gCONFIG.SystemConnectionString
            gCONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            ' Both gCONFIG and CONFIG get the same values, and BOOK reuses the system connection
            ' string.
            gCONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString

            CONFIG.CONN_STRING_SIST = gCONFIG.SystemConnectionString
            CONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            CONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString

            Try
                ' Opening and then closing the connection only tests reachability; on failure a
                ' warning is shown and the function returns False.
                lConn = New SqlConnection(gCONFIG.SystemConnectionString)
                lConn.Open()
                lConn.Close()
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("No se encuentra disponible la Base de Datos del Sistema. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            Finally
                If lConn IsNot Nothing Then
                    lConn.Dispose()
                End If
            End Try

            Try
                lConn = New SqlConnection(gCONFIG.PassConnectionString)
                lConn.Open()
                lConn.Close()
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("No se encuentra disponible la Base de Datos de Usuarios. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            Finally
                lConn.Close()
            End Try

            Return True

        Catch ex As Exception
            ' No value is returned on this path, so the function yields False and Main ends.
            MessageBox.Show("GetConfiguracionGeneral : " + ex.Message)
        End Try

    End Function

End Module
