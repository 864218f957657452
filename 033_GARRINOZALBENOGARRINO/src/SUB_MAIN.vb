Imports LORVAVEX.ESPIRIT

Module SUB_MAIN


    Sub Main(ByVal aArrgs() As String)

        Dim MdiForm As Form
        Dim lTipo As String = String.Empty

        Try
            ' End stops the process at once.
            If GetConfiguracionGeneral() = False Then
                End 'se finaliza sin mostrar un mensaje de error, un mensaje ya es envido desde la funcion de Configuracion

            End If

            ' This is set before any form is created, so dates and numbers are formatted as es-MX.
            Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("es-MX")

            If aArrgs.Length > 0 Then
                lTipo = aArrgs(0)
            End If


            ' The code is trimmed and compared in upper case, so " 9k" opens NR9K0011. With no
            ' argument or an unknown code, MdiForm stays Nothing and no window is shown.
            Select Case lTipo.ToUpper.Trim
                Case "35" 'reporte de ingresos
                    MdiForm = New RC350010
                Case "7B" 'Reporte de Versiones Publicas
                    ' NR7B0010 no está en ninguna parte: la clave no abre nada.
                Case "9K" 'Reporte de Turnos
                    MdiForm = New NR9K0011
                Case "85" 'Reporte de Agenda (Resumen de Agenda)
                    ' NR850010 no está en ninguna parte: la clave no abre nada.
                Case "8D" 'Rponte de Turnero REQU01REPORTESTEXITOTURNERO
                    MdiForm = New NR8D0011
                Case "98" 'Rponte de Turnero REQU01REPORTESTEXITOTURNERO por zona
                Case "9P" 'Reporte de tiempo de atencion en UGC
                    ' NR9P0010 no está en ninguna parte: la clave no abre nada.
                Case "9N" 'Reporte de Turnos
                    MdiForm = New NR9N0010
                Case "9T" 'Reporte de Turnos
                    MdiForm = New NR9T0010
                Case Else

            End Select

            If Not MdiForm Is Nothing Then
                MdiForm.ShowDialog()
            End If

        Catch ex As Exception
            MessageBox.Show("Main : " & ex.Message)
        Finally
            If Not MdiForm Is Nothing Then
                MdiForm.Dispose()
            End If
        End Try
    End Sub


    Private Function GetConfiguracionGeneral() As Boolean

        Dim lConSist As System.Data.SqlClient.SqlConnection

        Try

            gCONFIG = New LORVAVEX.PROCNASA.BusinessLayer.CLS_Config99("Lorvavex")
            gCONFIG.Read()

            ' If the "Lorvavex" settings have an empty Server, the "Espirit" settings are used
            ' instead.
            If gCONFIG.Server = String.Empty Then
                gCONFIG = New LORVAVEX.PROCNASA.BusinessLayer.CLS_Config99("Espirit")
                gCONFIG.Read()
            End If

            gCONFIG.CONN_STRING_SIST = gCONFIG.SystemConnectionString
            gCONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            gCONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString 'modificación para declarar que no se conecta a otra BD para citas

            LORVAVEX.PROCNASA.[GLOBAL].CONFIG = gCONFIG

            Try
                ' Opening and closing only checks that the server can be reached. On failure the
                ' warning is shown and False makes Main end before any report opens.
                lConSist = New System.Data.SqlClient.SqlConnection(gCONFIG.SystemConnectionString)
                lConSist.Open()
                lConSist.Close()
            Catch ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos del Sistema. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            Finally
                lConSist.Dispose()
            End Try

            Try
                lConSist = New System.Data.SqlClient.SqlConnection(gCONFIG.PassConnectionString)
                lConSist.Open()
                lConSist.Close()
            Catch ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos de Usuarios. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            Finally
                lConSist.Close()
            End Try

            Return True

        Catch ex As Exception
            ' After this message the function falls off its end and returns False, the Boolean
            ' default, so Main also stops.
            MessageBox.Show("GetConfiguracionGeneral : " & ex.Message)
        End Try

    End Function

End Module
