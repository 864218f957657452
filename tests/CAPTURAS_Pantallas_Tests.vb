Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CAPTURAS

''' <summary>
''' Pantallas de catálogo de CAPTURAS.exe (007) que abren las claves 51, 52, 55, 56, 57, 58 y 59 contra db/
''' (033_capturas_pantallas.sql) por el stand-in: cada prueba llena los controles de la pantalla, oprime sus botones
''' y lee lo que quedó en la base. Los controles y los procedimientos de las formas son Friend/Private: se alcanzan
''' por reflexión, como los alcanza el diseñador.
''' </summary>
Public Class CAPTURAS_Pantallas_Tests

    Public Sub New()
        ConectaSistema()
        Global.LORVAVEX.ZALBENO.MOD_GLOBAL.gUSUARIO = New Global.LORVAVEX.PROCNASA.Classes.CLS_USUARIO With {.Login = "ADMIN"}
    End Sub

    Private Shared Function Ctl(Of T)(ByVal frm As Form, ByVal nombre As String) As T
        Return CType(frm.GetType().GetProperty(nombre, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(frm), T)
    End Function

    Private Shared Sub Llama(ByVal frm As Object, ByVal metodo As String, ByVal ParamArray args() As Object)
        frm.GetType().GetMethod(metodo, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(frm, args)
    End Sub

    Private Shared Function Valor(ByVal sql As String, ByVal ParamArray pares() As Object) As Object
        Using cn As New SqlConnection(Conexion), cmd As New SqlCommand(sql, cn)
            cn.Open()
            For i As Integer = 0 To pares.Length - 1 Step 2
                cmd.Parameters.AddWithValue(CStr(pares(i)), pares(i + 1))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Registro patronal (clave 57): alta, clave repetida, edición del mismo registro.</summary>
    <Fact>
    Public Sub RegistroPatronal_AltaRepetidoYCambio()
        Valor("DELETE FROM dbENC128 WHERE cve13 = @C", "@C", "T5700000001")
        Dim avisos1 As List(Of String) = Avisos(
            Sub()
                Using frm As New NC570011 With {.Operacion = "A", .usuario = "ADMIN"}
                    frm.Show()
                    Ctl(Of TextBox)(frm, "txtRegistro").Text = "T5700000001"
                    Ctl(Of TextBox)(frm, "txtDescripcion").Text = "REGISTRO DE PRUEBA"
                    Ctl(Of TextBox)(frm, "txtRiesgoTrab").Text = "2.5984"
                    Ctl(Of ComboBox)(frm, "cmbClase").SelectedIndex = 2
                    Ctl(Of Button)(frm, "btnAceptar").PerformClick()
                    ' La misma clave otra vez: al salir del campo la pantalla la rechaza y la borra.
                    Llama(frm, "ValidaExiste")
                    Assert.Equal("", Ctl(Of TextBox)(frm, "txtRegistro").Text)
                End Using
            End Sub)
        Assert.Equal({"El registro patronal ya Existe.", "Registro Actualizado"}, avisos1.Distinct().OrderBy(Function(a) a).ToArray())
        Assert.Equal("REGISTRO DE PRUEBA|III|2.5984", Valor("SELECT txt8 || '|' || txt329 || '|' || num156 FROM dbENC128 WHERE cve13 = @C", "@C", "T5700000001"))

        Dim avisos2 As List(Of String) = Avisos(
            Sub()
                Using frm As New NC570011 With {.Operacion = "E", .usuario = "ADMIN", .CveRegPat = "T5700000001"}
                    frm.Show()
                    Assert.Equal("REGISTRO DE PRUEBA", Ctl(Of TextBox)(frm, "txtDescripcion").Text)
                    Assert.False(Ctl(Of TextBox)(frm, "txtRegistro").Enabled)
                    Ctl(Of TextBox)(frm, "txtDescripcion").Text = "REGISTRO CAMBIADO"
                    Ctl(Of Button)(frm, "btnAceptar").PerformClick()
                End Using
            End Sub)
        Assert.Equal({"Registro Actualizado"}, avisos2.Distinct().ToArray())
        Assert.Equal("REGISTRO CAMBIADO", Valor("SELECT txt8 FROM dbENC128 WHERE cve13 = @C", "@C", "T5700000001"))
        Assert.Equal(1, CInt(Valor("SELECT COUNT(*) FROM dbENC128 WHERE cve13 = @C", "@C", "T5700000001")))
    End Sub

End Class
