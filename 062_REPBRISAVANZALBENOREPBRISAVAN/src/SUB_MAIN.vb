' Starts the program by loading configuration and checking that the system and user databases both
' open. If either check fails, the process ends. Otherwise the first command-line argument,
' trimmed and upper-cased, selects which report form to show modally. Connection strings are
' written into two shared configuration objects, gCONFIG and the PROCNASA library's GLOBAL.CONFIG,
' so code in both places sees the same databases.
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT

Module SUB_MAIN

    Public Sub Main(ByVal aArrgs() As String)
        Dim lForma As Form
        Dim lForGeneral As String = String.Empty
        Try
            ' End stops the process at once, so no form is created when configuration or a
            ' connection test fails.
            If Not GetConfiguracionGeneral() Then End
            If aArrgs.Length > 0 Then lForGeneral = aArrgs(0)
            ' For example, an argument of " 8d " becomes "8D" and opens NR8D0011. With no argument
            ' the key is empty and falls to Case Else.
            Select Case lForGeneral.ToUpper.Trim
                Case "29"
                    lForma = New NC290011
                Case "85"
                    lForma = New NR850012
                Case "8D"
                    lForma = New NR8D0011
                Case "8Q"
                    lForma = New NR8Q0011
                Case "9A"
                    ' NR9A0010 no está en ninguna parte: la clave no abre nada.
                Case "9J"
                    lForma = New NR9J0011
                Case "9K"
                    lForma = New NR9K0011
                Case "9O"
                    lForma = New NR9O0011
                Case "9P"
                    lForma = New NR9P0011
                Case "9W"
                    lForma = New NR9W0010
                Case "9X"
                    lForma = New NR9X0010
                Case "MP"
                    lForma = New NRMP0010
                Case Else
            End Select
            ' Unmatched keys leave lForma as Nothing, so nothing is shown and the program just
            ' returns.
            If Not lForma Is Nothing Then lForma.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("Main : " & ex.Message)
        Finally
            If Not lForma Is Nothing Then lForma.Dispose()
        End Try
    End Sub
    Private Function GetConfiguracionGeneral() As Boolean
        Dim lConn As SqlConnection
        Try
            gCONFIG.Read()

            gCONFIG.CONN_STRING_SIST = gCONFIG.SystemConnectionString
            gCONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            ' BOOK has no value of its own and reuses the system connection string.
            gCONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString

            ' The same three strings are copied into the library's global configuration.
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_SIST = gCONFIG.SystemConnectionString
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString

            Try
                ' The connection is opened and closed at once only to prove the database is
                ' reachable. On failure a warning is shown and False is returned, which makes Main
                ' end.
                lConn = New SqlConnection(gCONFIG.SystemConnectionString)
                lConn.Open()
                lConn.Close()
            Catch ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos del Sistema. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            Finally
                lConn.Dispose()
            End Try

            Try
                lConn = New SqlConnection(gCONFIG.PassConnectionString)
                lConn.Open()
                lConn.Close()
            Catch ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos de Usuarios. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            Finally
                lConn.Close()
            End Try

            ' Both databases opened successfully.
            Return True
        Catch ex As Exception
            ' After this message the function ends with no Return, so it yields the Boolean
            ' default False and Main ends.
            MessageBox.Show("GetConfiguracionGeneral : " & ex.Message)
        End Try
    End Function
End Module
