' Declares a data holder with four string properties and an integer Row, all auto-implemented.
Namespace EntityObjects.WSSAT
Public Class WsSatEstatus

    Public Property RFCEmisor As String
    Public Property RFCReceptor As String
    Public Property Total As String
    Public Property UUID As String
    Public Property Row As Integer

End Class
End Namespace
