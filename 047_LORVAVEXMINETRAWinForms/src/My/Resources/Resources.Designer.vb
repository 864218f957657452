' My.Resources de LORVAVEX.MINETRA.WinForms: las imágenes que leen los diseñadores de sus formas y controles.
Namespace My.Resources

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("LORVAVEX.MINETRA.WinForms.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>Imagen del botón de borrar de CTRL_MailFileAttach (sólo de adorno: imagen en blanco).</summary>
        Friend ReadOnly Property Delete_active() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Delete_active", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>Imagen del botones Aceptar de xEBC210012 y Publicar de xEBD490010 (sólo de adorno: imagen en blanco).</summary>
        Friend ReadOnly Property Symbol_Check() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Symbol_Check", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>Imagen del botón Cancelar de xEBD490010 (sólo de adorno: imagen en blanco).</summary>
        Friend ReadOnly Property Symbol_Delete_12x12() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Symbol_Delete_12x12", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>Imagen del botón Cancelar de xEBC210012 (sólo de adorno: imagen en blanco).</summary>
        Friend ReadOnly Property Symbol_Restricted_12x12() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Symbol_Restricted_12x12", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
