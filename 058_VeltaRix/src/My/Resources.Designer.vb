' My.Resources de VeltaRix: sólo los tres recursos
' que lee el código. ParametrosVeltaRix es el texto XML que CLS_MenuOption.CreateFileMenu escribe en
' ParametrosVeltaRix.xml; Symbol_Check y Symbol_Delete_12x12 son íconos de apariencia (no están en
' Resources.resx: GetObject devuelve Nothing y el control queda con su imagen por omisión).
Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("VeltaRix.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property ParametrosVeltaRix() As String
            Get
                Return ResourceManager.GetString("ParametrosVeltaRix")
            End Get
        End Property

        Friend ReadOnly Property Symbol_Check() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Symbol_Check"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Symbol_Delete_12x12() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Symbol_Delete_12x12"), System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
