' A memberless class, the second parameter of one CLS_MENU.CreateMenuItem overload.
Namespace Global.LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Public Class CLS_MenuOptionInfo
End Class
End Namespace
