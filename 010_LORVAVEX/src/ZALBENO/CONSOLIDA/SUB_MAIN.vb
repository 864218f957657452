' Program entry point: loads configuration, checks that both databases can be reached, logs the
' user in from command-line arguments, and opens one of three forms. GetConfiguracionGeneral runs
' first. It fills gCONFIG and publishes it to PROCNASA's global CONFIG before the culture, system
' key and login are set. Any failed step shows a message and ends the program.
Option Explicit On

Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.PROCNASA

Namespace ZALBENO.CONSOLIDA
Module SUB_MAIN
	Public Sub Main(aArrgs As String())

		Dim x As Form
		Dim nombreSistema As String = String.Empty

		Try
			' When configuration or a connection test fails, the program stops before any login.
			If Not GetConfiguracionGeneral() Then End

			System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("es-MX")

			PROCNASA.[GLOBAL].CONFIG.CLAVE_SISTEMA = "ESTUDER"

			' At least user and password are needed, and a third argument picks the form. For
			' example, arguments "u p 20" open CS200010. With only two arguments, nombreSistema
			' stays empty and reaches Case Else.
			If aArrgs.Length > 1 Then

				Dim usr As String = aArrgs(0)
				Dim pwd As String = aArrgs(1)
				If aArrgs.Length > 2 Then
					nombreSistema = aArrgs(2)
				End If

				If CLS_USUARIO.ExistUsuario_(usr, pwd) Then
					gUSUARIO = CLS_USUARIO.GetUsuaurioByLogin_(usr)

				Else
					MessageBox.Show("Usuario NO registrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
					End

				End If

			Else
				MessageBox.Show("Argumentos invalidos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
				End
			End If


			' Trimming lets " 30 " still match "30".
			Select Case nombreSistema.ToUpper.Trim

				Case "10"
					x = New CS100010
				Case "20"
					x = New CS200010
				Case "30"
					x = New CS300010
				Case Else
					MessageBox.Show("Error en definicion de parametros", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
			End Select

			' After Case Else x is still Nothing, so no dialog is shown.
			If x IsNot Nothing Then x.ShowDialog()

		Catch ex As Exception
			MessageBox.Show("Main : " & ex.Message)
		Finally
			' The form is disposed after its dialog closes or after an exception.
			If Not x Is Nothing Then x.Dispose()
		End Try

	End Sub

	''' <summary>
	''' Returns True only when both test connections open. If the outer Catch runs, the function
	''' returns the default False.
	''' </summary>
	Private Function GetConfiguracionGeneral() As Boolean
		Dim cnPRUEBA As System.Data.SqlClient.SqlConnection
		Try
			gCONFIG = New PROCNASA.BusinessLayer.CLS_Config99("Lorvavex")
			gCONFIG.Read()

			' The "Zalbeno" settings are read only when the "Lorvavex" ones give an empty Server.
			If gCONFIG.Server = String.Empty Then

				gCONFIG = New PROCNASA.BusinessLayer.CLS_Config99("Zalbeno")
				gCONFIG.Read()

			End If

			gCONFIG.CONN_STRING_SIST = gCONFIG.SystemConnectionString
			gCONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
			' The book connection reuses the system connection string.
			gCONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString

			PROCNASA.[GLOBAL].CONFIG = gCONFIG

			Try
				' The connection is opened and closed only to test it. On failure Main ends.
				cnPRUEBA = New System.Data.SqlClient.SqlConnection(gCONFIG.SystemConnectionString)
				cnPRUEBA.Open()
				cnPRUEBA.Close()
			Catch ex As Exception
				MessageBox.Show("No se encuentra disponible la Base de Datos del Sistema. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
				Return False
			Finally
				If cnPRUEBA IsNot Nothing Then cnPRUEBA.Dispose()
			End Try

			Try
				cnPRUEBA = New System.Data.SqlClient.SqlConnection(gCONFIG.PassConnectionString)
				cnPRUEBA.Open()
				cnPRUEBA.Close()
			Catch ex As Exception
				MessageBox.Show("No se encuentra disponible la Base de Datos de Usuarios. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
				Return False
			Finally
				cnPRUEBA.Close()
			End Try

			Return True
		Catch ex As Exception
			MessageBox.Show("GetConfiguracionGeneral : " & ex.Message)
		End Try

	End Function


End Module
End Namespace
