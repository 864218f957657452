' Declares CLS_TrabajadorInfo as a class with no members, so its instances carry no data.
Namespace ESPIRIT.Layers.Interfases
    Public Class CLS_TrabajadorInfo

    End Class
End Namespace
