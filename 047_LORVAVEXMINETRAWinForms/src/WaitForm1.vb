''' <summary>
''' Aviso de espera que los verificadores muestran con SplashScreenManager (GetType(WaitForm1)).
''' Es la forma de LORVAVEX.MINETRA.CoreFoundation (046), que también la llama por ese nombre.
''' </summary>
Public Class WaitForm1
    Inherits LORVAVEX.MINETRA.CoreFoundation.WaitForm1

End Class
