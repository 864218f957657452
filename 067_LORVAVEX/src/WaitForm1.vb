''' <summary>
''' Aviso de espera del manifiesto (NR730011: SplashScreenManager con GetType(WaitForm1)); es la forma de
''' LORVAVEX.MINETRA.CoreFoundation (046), como la de 047.
''' </summary>
Public Class WaitForm1
    Inherits LORVAVEX.MINETRA.CoreFoundation.WaitForm1

End Class
