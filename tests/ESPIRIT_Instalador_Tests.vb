Imports System.Data.SqlClient
Imports System.Windows.Forms

''' <summary>
''' El instalador de Espirit (Espirit1.exe CHK: CLS_MenuOption de 051 y CLS_CHKEspiritBAL de 014) sobre la base de db/:
''' sus books, sus catálogos fijos (recursos que son los archivos de GarreVel y db/075_veltarix), el menú y la cinta.
''' </summary>
Public Class ESPIRIT_Instalador_Tests

    Private Shared Function Valor(ByVal sql As String) As Object
        Using cn As New SqlConnection(Conexion), cmd As New SqlCommand(sql, cn)
            cn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Sí a la pregunta: sólo el aviso de que terminó; quedan el book de escolaridad con su catálogo fijo y la
    ''' opción del menú que abre el ABC de trabajadores.</summary>
    <Fact>
    Public Sub Chk_InstalaLibrosCatalogosYMenuSinAvisosDeError()
        ConectaSistema()
        LORVAVEX.PROCNASA.GLOBAL.gUsuario = LORVAVEX.PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_("ADMIN")
        LORVAVEX.ZALBENO.MOD_GLOBAL.gUSUARIO = LORVAVEX.PROCNASA.GLOBAL.gUsuario
        Dim textos As New List(Of String)
        DesdeBin(Sub() textos = Avisos(Sub() Call New LORVAVEX.MINETRA.Satelites.ChkEspirit.Classes.CLS_MenuOption("CHK").PerformOption(), DialogResult.Yes))
        Assert.True(textos.Count = 2, String.Join(" | ", textos))
        Assert.Equal("Proceso de verificación terminado correctamente.", textos(1))
        Assert.Equal(5, CInt(Valor("SELECT COUNT(*) FROM dbENC20")))
        Assert.Equal("CAPTURAS.exe", CStr(Valor("SELECT EJECUTABLE FROM estuder.dbMENU WHERE OPCION = 'ABC de Trabajadores' AND PROGRAMCODE = 'Espirit'")))
    End Sub

End Class
