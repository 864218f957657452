' Holds one user's place in a boss hierarchy for display in a list. ToString indents the name by
' the user's level.
Imports System

Namespace ABCP
Public Class UserTreeInfo
    Property Id As Integer
    Property Login As String
    Property Name As String
    Property BossId As Integer
    Property Level As Integer

    Sub New(ByVal UserId As Integer, ByVal UserLogin As String, ByVal UserName As String, ByVal UserBossId As Integer, ByVal UserLevel As Integer)
        Id = UserId
        Login = UserLogin
        Name = UserName
        BossId = UserBossId
        Level = UserLevel
    End Sub

    Public Overrides Function ToString() As String
        ' Adds five spaces per level, so Level 2 with Name "X" gives ten spaces then X.
        Return String.Format("{0}{1}", Space(5 * Level), Name)
    End Function
End Class
End Namespace
