' Declares CRVISOR in the ESPIRIT.REPORTES namespace as a public class with no members of its own.
Namespace ESPIRIT.REPORTES
Public Class CRVISOR

End Class
End Namespace
