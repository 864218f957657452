' Exercises the configuration wizard NC000011 by filling its controls found by name and invoking
' its private click handlers through reflection. The Finalizar test injects a CLS_Config99
' pointing at a temporary folder, renames dbCLIENT_CONFIG in ESTUDER so the check must recreate
' it, then reads the saved file back and queries the new table. Finally restores the original
' table and deletes the folder.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.PROCNASA.BusinessLayer

''' <summary>
''' El asistente CONFIGURA (024 NC000011): Finalizar guarda TABGRL01.xml con CLS_Config99.Save y comprueba las
''' estructuras marcadas (CLS_DbSTRUCTURE con las tablas de db/ que da CLS_TableStruct); Probar Conexión rechaza una
''' contraseña que el servidor no acepta. La forma guarda en una carpeta temporal, no en bin/.
''' </summary>
Public Class CONFIGURA_Tests

    Private Shared Sub Ejecuta(ByVal sql As String)
        ' Same server and login as Conexion, but on the ESTUDER catalog, where dbCLIENT_CONFIG
        ' lives.
        Using cn As New SqlConnection(New SqlConnectionStringBuilder(Conexion) With {.InitialCatalog = "ESTUDER"}.ConnectionString), cmd As New SqlCommand(sql, cn)
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Un control de la forma (los del diseñador son Friend).</summary>
    Private Shared Function Control(ByVal forma As NC000011, ByVal nombre As String) As Control
        ' Searches nested containers; a missing name throws IndexOutOfRangeException from the
        ' empty result.
        Return forma.Controls.Find(nombre, True)(0)
    End Function

    Private Shared Sub Llena(ByVal forma As NC000011, ByVal password As String)
        Dim cadena As New SqlConnectionStringBuilder(Conexion)
        Control(forma, "txtServidor").Text = cadena.DataSource
        Control(forma, "txtLogin").Text = cadena.UserID
        Control(forma, "txtPass").Text = password
        Control(forma, "cmbEspirit").Text = "ESPIRIT"
        Control(forma, "cmbPass").Text = "PASSWORDS"
        Control(forma, "cmbEstuder").Text = "ESTUDER"
        Control(forma, "txtNombreProyecto").Text = "PRUEBA"
    End Sub

    Private Shared Sub Clic(ByVal forma As NC000011, ByVal manejador As String)
        ' The form itself is passed as sender; these handlers only need the call.
        GetType(NC000011).GetMethod(manejador, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(forma, {forma, EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub Finalizar_GuardaLaConfiguracion_YCreaLaTablaQueFalta()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "configura_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(dir)
        ' Removing the table under its usual name forces Finalizar's structure check to create it,
        ' which the COUNT(*) below proves.
        Ejecuta("ALTER TABLE dbCLIENT_CONFIG RENAME TO dbCLIENT_CONFIG_PRUEBA")
        Try
            Dim mensajes As List(Of String)
            Using forma As New NC000011
                forma.CreateControl()
                ' Replacing mCONFIG before Finalizar makes TABGRL01.xml go to the temporary
                ' folder.
                GetType(NC000011).GetField("mCONFIG", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(forma, New CLS_Config99("Lorvavex", dir))
                Llena(forma, New SqlConnectionStringBuilder(Conexion).Password)
                CType(Control(forma, "chkEstuder"), CheckBox).Checked = True
                mensajes = Avisos(Sub() Clic(forma, "btnFinalizar_Click"))
            End Using
            Assert.Equal({"Configuración actualizada"}, mensajes.ToArray())

            Dim leido As CLS_Config99 = New CLS_Config99("Lorvavex", dir).Read()
            Assert.Equal(New SqlConnectionStringBuilder(Conexion).DataSource, leido.Server)
            Assert.Equal("ESTUDER", leido.DbEstuder)
            Assert.Equal("PRUEBA", leido.ProjectName)
            Using cn As New SqlConnection(leido.EstuderConnectionString), cmd As New SqlCommand("SELECT COUNT(*) FROM dbCLIENT_CONFIG", cn)
                cn.Open()
                ' The recreated table is new, so it has no rows.
                Assert.Equal(0, CInt(cmd.ExecuteScalar()))
            End Using
        Finally
            ' Drops the table the wizard created before renaming the original back; otherwise the
            ' rename would clash.
            Ejecuta("DROP TABLE IF EXISTS dbCLIENT_CONFIG")
            Ejecuta("ALTER TABLE dbCLIENT_CONFIG_PRUEBA RENAME TO dbCLIENT_CONFIG")
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub ProbarConexion_ContrasenaErronea_Rechazada()
        Using forma As New NC000011
            forma.CreateControl()
            ' Everything matches Conexion except the password, so the failure can only come from
            ' the credentials.
            Llena(forma, "no-es-la-clave")
            Dim mensajes As List(Of String) = Avisos(Sub() Clic(forma, "btnProbar_Click"))
            Assert.Equal({"No se pudo establecer conexión con la base de datos ESPIRIT"}, mensajes.ToArray())
        End Using
    End Sub

End Class
