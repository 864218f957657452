Namespace EntityObjects

    ''' <summary>Un archivo adjunto a un registro (dbFILESATTACH): ProgramSec = tabla dueña, IdSec = id del registro.</summary>
    Public Class CLS_FileAttachInfo
        Public Property Id As Integer
        Public Property FileName As String = ""
        Public Property FileData As Byte()
        Public Property AttachDate As Date = Now
        Public Property ContentType As String = ""
        Public Property ProgramSec As String = ""
        Public Property IdSec As Integer
    End Class

End Namespace
