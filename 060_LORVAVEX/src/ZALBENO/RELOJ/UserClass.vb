' Declares one delegate type that takes an Integer row and returns an Integer.
Namespace ZALBENO.RELOJ

#Region "UserList"
    Public Delegate Function delegateGetIconIndexForRow(ByVal row As Integer) As Integer

#End Region
End Namespace
