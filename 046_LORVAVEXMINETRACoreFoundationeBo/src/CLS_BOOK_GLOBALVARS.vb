''' <summary>
''' Holds one compile-time string constant naming the book, readable without creating an instance.
''' </summary>
Public Class CLS_BOOK_GLOBALVARS
    Public Const bookName_ As String = "Book_GlobalVars_Sist"

End Class
