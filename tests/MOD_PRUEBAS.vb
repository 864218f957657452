Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>Lo que comparten las pruebas: la cadena a la base del sistema por el stand-in, la conexión de los programas
''' y la captura de los MessageBox con que el código avisa sus errores.</summary>
Friend Module MOD_PRUEBAS

    ''' <summary>Cadena a la base del sistema por el stand-in (LORVAVEX_SQL la reemplaza).</summary>
    Friend ReadOnly Property Conexion As String
        Get
            Dim env As String = Environment.GetEnvironmentVariable("LORVAVEX_SQL")
            If Not String.IsNullOrEmpty(env) Then Return env
            Return "Data Source=127.0.0.1,1433;Initial Catalog=ESPIRIT;User ID=sa;Password=lorvavex;"
        End Get
    End Property

    ''' <summary>Apunta gCONFIG a la base como el SUB_MAIN de los programas; las tablas de ISR (GarreVel
    ''' CLS_TABLAS_IMPUESTOS) van por la configuración de PROCNASA, como en CALCULO.exe.</summary>
    Friend Sub ConectaSistema()
        Global.LORVAVEX.ZALBENO.MOD_GLOBAL.gCONFIG.CONN_STRING_SIST = Conexion
        Global.LORVAVEX.ZALBENO.MOD_GLOBAL.gCONFIG.CONN_STRING_BOOK = Conexion
        Dim cadena As New SqlConnectionStringBuilder(Conexion)
        With Global.LORVAVEX.PROCNASA.[GLOBAL].CONFIG
            .Server = cadena.DataSource
            .DbSystem = cadena.InitialCatalog
            .Username = cadena.UserID
            .Password = cadena.Password
        End With
    End Sub

    ''' <summary>Corre la acción con bin/ como carpeta actual, desde donde se inician los programas (README): lo que escriben
    ''' en ella (p. ej. el fondo Fondo_EspiritJPG.jpg del instalador de Espirit) queda junto a ellos.</summary>
    Friend Sub DesdeBin(ByVal accion As Action)
        Dim actual As String = Environment.CurrentDirectory
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        Try
            accion()
        Finally
            Environment.CurrentDirectory = actual
        End Try
    End Sub

    ''' <summary>Corre la acción y regresa el texto de los MessageBox que mostró (cerrándolos, o contestándolos con
    ''' respuesta); atiende, si se da, recibe antes cada forma modal y regresa True si ya la atendió.</summary>
    Friend Function Avisos(ByVal accion As Action, Optional ByVal respuesta As DialogResult = DialogResult.None,
                           Optional ByVal atiende As Func(Of Form, Boolean) = Nothing) As List(Of String)
        Dim textos As New List(Of String)
        Using reloj As New System.Windows.Forms.Timer With {.Interval = 100}
            AddHandler reloj.Tick,
                Sub()
                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                        If f.Modal AndAlso Not (atiende IsNot Nothing AndAlso atiende(f)) Then
                            ' El MessageBox de Mono guarda su texto en msgbox_text.
                            Dim campo As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                            textos.Add(If(campo IsNot Nothing, CStr(campo.GetValue(f)), f.Text))
                            If respuesta = DialogResult.None Then f.Close() Else f.DialogResult = respuesta
                        End If
                    Next
                End Sub
            reloj.Start()
            accion()
            reloj.Stop()
        End Using
        Return textos
    End Function

End Module
