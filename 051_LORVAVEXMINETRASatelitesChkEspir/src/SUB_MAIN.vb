Imports LORVAVEX.PROCNASA.Classes

''' <summary>
''' Espirit1.exe usuario password CLAVE [parámetros]: el programa que nombran los botones del book de conceptos
''' (014/020 CLS_ConceptosCalculoBAL: "Espirit1.exe", "&amp;USR &amp;PASS CONCEPTOEDITAR &amp;IDPROCEDIMIENTO", ...) y el
''' instalador de Espirit (CLS_CHKEspiritBAL, mDefaultExe). Lee la configuración, prueba las bases, valida al
''' usuario y corre la opción con CLS_MenuOption, como VeltaRix (058) con la suya.
''' </summary>
Module SUB_MAIN

    <STAThread>
    Public Sub Main(aArrgs As String())
        Try
            If Not GetConfiguracionGeneral() Then End

            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("es-MX")

            If aArrgs.Length > 2 Then
                If CLS_USUARIO.ExistUsuario_(aArrgs(0), aArrgs(1)) Then
                    LORVAVEX.PROCNASA.[GLOBAL].gUsuario = CLS_USUARIO.GetUsuaurioByLogin_(aArrgs(0))
                    LORVAVEX.ZALBENO.MOD_GLOBAL.gUSUARIO = LORVAVEX.PROCNASA.[GLOBAL].gUsuario
                Else
                    MessageBox.Show("Usuario NO registrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End
                End If

                Dim oMenuOption As New Classes.CLS_MenuOption(aArrgs(2))
                ' Del cuarto argumento en adelante van, en orden, a la lista de parámetros de la opción.
                For i As Integer = 3 To aArrgs.Length - 1
                    oMenuOption.ParameterList.Add(aArrgs(i))
                Next
                oMenuOption.PerformOption()
            Else
                MessageBox.Show("Argumentos invalidos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            MessageBox.Show("Main : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Lee la configuración, la comparte con PROCNASA y con 014, y prueba las dos bases; False termina Main.
    ''' </summary>
    Private Function GetConfiguracionGeneral() As Boolean
        Dim cnPRUEBA As System.Data.SqlClient.SqlConnection
        Try
            Dim mCONFIG As New LORVAVEX.PROCNASA.BusinessLayer.CLS_Config99("Lorvavex")
            mCONFIG.Read()
            If mCONFIG.Server = String.Empty Then
                mCONFIG = New LORVAVEX.PROCNASA.BusinessLayer.CLS_Config99("Zalbeno")
                mCONFIG.Read()
            End If
            mCONFIG.CONN_STRING_SIST = mCONFIG.SystemConnectionString
            mCONFIG.CONN_STRING_PASS = mCONFIG.PassConnectionString
            mCONFIG.CONN_STRING_BOOK = mCONFIG.SystemConnectionString
            mCONFIG.CLAVE_SISTEMA = "ESTUDER"
            LORVAVEX.PROCNASA.[GLOBAL].CONFIG = mCONFIG
            LORVAVEX.ZALBENO.MOD_GLOBAL.gCONFIG = mCONFIG

            Try
                cnPRUEBA = New System.Data.SqlClient.SqlConnection(mCONFIG.SystemConnectionString)
                cnPRUEBA.Open()
                cnPRUEBA.Close()
            Catch ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos del Sistema. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End Try

            Try
                cnPRUEBA = New System.Data.SqlClient.SqlConnection(mCONFIG.PassConnectionString)
                cnPRUEBA.Open()
                cnPRUEBA.Close()
            Catch ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos de Usuarios. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End Try

            Return True
        Catch ex As Exception
            MessageBox.Show("GetConfiguracionGeneral : " & ex.Message)
            Return False
        End Try
    End Function

End Module
