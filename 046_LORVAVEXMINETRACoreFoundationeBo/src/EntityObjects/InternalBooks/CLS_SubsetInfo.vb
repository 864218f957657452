' Holds one subset's settings as plain properties with no logic; its text properties start as
' empty strings rather than Nothing.
Namespace EntityObjects.InternalBooks

    ''' <summary>Configuración de un subset: la vista de captura/consulta de un book.</summary>
    Public Class CLS_SubsetInfo

        Public Enum eSubSetSourceType
            Book = 0
            Report = 1
        End Enum

        Public Property Id As Integer
        Public Property Code As String = ""
        Public Property Title As String = ""
        Public Property SourceId As Integer
        ''' <summary>
        ''' A new instance starts as Book, the enum's 0 value.
        ''' </summary>
        Public Property SourceType As eSubSetSourceType = eSubSetSourceType.Book
        Public Property FilterId As Integer
        ''' <summary>
        ''' These flags all start False, so each feature is off unless set.
        ''' </summary>
        Public Property AllowEdit As Boolean
        Public Property AllowNew As Boolean
        Public Property DisplayEmailButton As Boolean
        Public Property DisplayExcelButton As Boolean
        Public Property DisplayPreviewButton As Boolean

    End Class

End Namespace
