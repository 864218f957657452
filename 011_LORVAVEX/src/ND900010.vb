''' <summary>
''' Declares an empty public class with no members of its own.
''' </summary>
Public Class ND900010

End Class
