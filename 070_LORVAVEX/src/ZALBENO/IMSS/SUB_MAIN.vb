' Starts VARIABILIDAD: it loads and shares the configuration, checks both databases, validates the
' user and password from the command line, and opens the IMSS form chosen by the third argument as
' a modal dialog. A failed check before the form is chosen ends the process with End. An unknown
' or missing key shows an error and opens nothing. The form is disposed in Finally after
' ShowDialog returns or throws.
Imports LORVAVEX.PROCNASA.Classes

Namespace ZALBENO.IMSS
Module SUB_MAIN
    ''' <summary>
    ''' VARIABILIDAD.exe usuario password clave (menú de 014): 40 Kardex Variabilidad, 41 Cálculo de Variables,
    ''' 44 Consulta Variabilidad, 50 Aumento Masivo, 52 Borrado de Aumento / Desafectar, 53 Reporte Acreditados,
    ''' 55 Recalcula Salario Integrado. Las claves 45 y 47 (Liq. Mensual / Bimestral) no tienen forma en esta parte.
    ''' </summary>
    <STAThread>
    Public Sub Main(aArrgs As String())

        Dim forma As Form = Nothing
        Dim clave As String = String.Empty

        Try
            If Not GetConfiguracionGeneral() Then End

            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("es-MX")

            ' At least user and password are required. clave stays empty when there is no third
            ' argument, which falls to Case Else below.
            If aArrgs.Length > 1 Then
                If aArrgs.Length > 2 Then clave = aArrgs(2)
                If CLS_USUARIO.ExistUsuario_(aArrgs(0), aArrgs(1)) Then
                    gUSUARIO = CLS_USUARIO.GetUsuaurioByLogin_(aArrgs(0))
                Else
                    MessageBox.Show("Usuario NO registrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End
                End If
            Else
                MessageBox.Show("Argumentos invalidos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If

            ' Matching ignores case and surrounding spaces; key 41 opens NC410011 and 55 opens
            ' NC550010.
            Select Case clave.ToUpper.Trim
                Case "40" : forma = New NC400010
                Case "41" : forma = New NC410011
                Case "44" : forma = New NC440010
                Case "50" : forma = New NC500010
                Case "52" : forma = New NC520010
                Case "53" : forma = New NC530010
                Case "55" : forma = New NC550010
                Case Else
                    MessageBox.Show("Error en definicion de parametros", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Select

            If forma IsNot Nothing Then forma.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("Main : " & ex.Message)
        Finally
            If forma IsNot Nothing Then forma.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Lee la configuración, la comparte con PROCNASA y prueba las dos bases; False termina Main.
    ''' </summary>
    Private Function GetConfiguracionGeneral() As Boolean
        Dim cnPRUEBA As System.Data.SqlClient.SqlConnection = Nothing
        Try
            gCONFIG = New PROCNASA.BusinessLayer.CLS_Config99("Lorvavex")
            gCONFIG.Read()
            ' Falls back to the "Zalbeno" configuration when "Lorvavex" yields an empty Server.
            If gCONFIG.Server = String.Empty Then
                gCONFIG = New PROCNASA.BusinessLayer.CLS_Config99("Zalbeno")
                gCONFIG.Read()
            End If

            gCONFIG.CONN_STRING_SIST = gCONFIG.SystemConnectionString
            gCONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            gCONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString
            ' Shared through PROCNASA.[GLOBAL].CONFIG before any user lookup in Main runs.
            PROCNASA.[GLOBAL].CONFIG = gCONFIG

            ' Only the system and user databases are opened. The first that fails shows the
            ' warning and returns False, so the second one is not tried.
            For Each cadena As String In {gCONFIG.SystemConnectionString, gCONFIG.PassConnectionString}
                Try
                    cnPRUEBA = New System.Data.SqlClient.SqlConnection(cadena)
                    cnPRUEBA.Open()
                    cnPRUEBA.Close()
                Catch ex As Exception
                    MessageBox.Show("No se encuentra disponible la Base de Datos. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                Finally
                    ' The null-conditional call covers a connection that was never created. One
                    ' variable serves both iterations and is disposed each time.
                    cnPRUEBA?.Dispose()
                End Try
            Next

            Return True
        Catch ex As Exception
            MessageBox.Show("GetConfiguracionGeneral : " & ex.Message)
        End Try
        ' Reached only after the outer Catch runs, so any unexpected error also makes Main end.
        Return False
    End Function

End Module
End Namespace
