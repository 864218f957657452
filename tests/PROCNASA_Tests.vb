' Checks that CLS_Config99 writes its settings to a folder and reads back the same values,
' including the system connection string built from them. It also checks that the written
' TABGRL01.xml stores the password encoded and the password database name in row 1. The access
' tests load GLOBAL.CONFIG from the configuration beside the test assembly, then check that
' CLS_USUARIO accepts the initial user and rejects a wrong password or an unknown login.
Imports System.IO
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.Classes

''' <summary>
''' LORVAVEX.PROCNASA (071): el archivo de configuración (Save y luego Read) y las reglas de acceso de
''' CLS_USUARIO contra la base de usuarios por el stand-in de SQL Server (usuario inicial ADMIN / ADMIN).
''' </summary>
Public Class PROCNASA_Tests

    ''' <summary>
    ''' Folder of the assembly that holds CLS_Config99; the access tests read their configuration
    ''' from there.
    ''' </summary>
    Private Shared ReadOnly BIN As String = Path.GetDirectoryName(GetType(CLS_Config99).Assembly.Location)

    <Fact>
    Public Sub Configuracion_SaveLuegoRead_RegresaLosMismosValores()
        ' A unique temporary folder per run keeps runs from sharing a file; the Finally block
        ' removes it.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "procnasa_" & Guid.NewGuid.ToString("N"))
        Try
            Dim cfg As New CLS_Config99("Lorvavex", dir) With {.Server = "127.0.0.1,1433", .Username = "lorvavex", .Password = "Clave#1",
                                                               .DbSystem = "ESPIRIT", .DbPass = "PASSWORDS", .DbEstuder = "ESTUDER", .ProjectName = "PRUEBA"}
            cfg.Save()

            Dim leido As CLS_Config99 = New CLS_Config99("Lorvavex", dir).Read()
            Assert.Equal("127.0.0.1,1433", leido.Server)
            Assert.Equal("lorvavex", leido.Username)
            Assert.Equal("Clave#1", leido.Password)
            Assert.Equal("PASSWORDS", leido.DbPass)
            Assert.Equal("PRUEBA", leido.ProjectName)
            Assert.Equal("Data Source=127.0.0.1,1433;Initial Catalog=ESPIRIT;User ID=lorvavex;Password=Clave#1;", leido.SystemConnectionString)

            ' El mismo archivo como lo lee 001 NM100010: renglón 1 = base de passwords, contraseña codificada.
            Dim ds As New DataSet
            ds.ReadXml(Funciones.mod_path_(dir) & "TABGRL01.xml")
            ' Rows(1) is the second row of the table, since rows are zero-based.
            Dim pas As String = CStr(ds.Tables("TABGRL01").Rows(1)("PASBD01"))
            Assert.NotEqual("Clave#1", pas)
            Assert.Equal("Clave#1", Funciones.Decodifica_(pas))
            Assert.Equal("PASSWORDS", CStr(ds.Tables("TABGRL01").Rows(1)("DB01")))
        Finally
            If Directory.Exists(dir) Then Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub Acceso_UsuarioInicial_Aceptado()
        ' The configuration is loaded before any CLS_USUARIO call in each access test.
        [GLOBAL].CONFIG = New CLS_Config99("Lorvavex", BIN).Read()
        Assert.True(CLS_USUARIO.ExistUsuario_("ADMIN", "ADMIN"))
        ' The lowercase login still returns the user stored as ADMIN.
        Dim usuario As CLS_USUARIO = CLS_USUARIO.GetUsuaurioByLogin_("admin")
        Assert.Equal("ADMIN", usuario.Login)
        Assert.Equal(1, usuario.Nivel)
    End Sub

    ''' <summary>
    ''' One case has a wrong password and the other an unknown login; both must be rejected.
    ''' </summary>
    <Theory>
    <InlineData("ADMIN", "OTRA")>
    <InlineData("NADIE", "ADMIN")>
    Public Sub Acceso_ContrasenaErroneaOUsuarioDesconocido_Rechazado(login As String, password As String)
        [GLOBAL].CONFIG = New CLS_Config99("Lorvavex", BIN).Read()
        Assert.False(CLS_USUARIO.ExistUsuario_(login, password))
    End Sub

End Class
