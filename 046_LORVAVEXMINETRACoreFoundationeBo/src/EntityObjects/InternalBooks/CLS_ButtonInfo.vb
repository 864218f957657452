Namespace EntityObjects.InternalBooks

    ''' <summary>
    ''' Un botón de una sección de programa (dbBUTTONS), p.ej. los botones de un subset
    ''' (ProgramSectionName "Subconjunto", IdConfiguracion = Id del subset) que abren un programa
    ''' con sus argumentos (&amp;USR &amp;PASS ACCION &amp;CAMPO).
    ''' </summary>
    Public Class CLS_ButtonInfo

        Public Enum eType
            Program = 0
        End Enum

        Public Property Id As Integer
        Public Property ProgramName As String = ""
        Public Property ProgramSectionName As String = ""
        Public Property Prompt As String = ""
        Public Property Description As String = ""
        Public Property ProcessType As eType = eType.Program
        Public Property ExeFullPath As String = ""
        Public Property ExeParameters As String = ""
        Public Property IdConfiguracion As Integer

    End Class

End Namespace
