' Holds a header record with observations text and its detail lines.
Imports System.Collections.Generic
Namespace EntityObjects
Public Class CLS_QueAprendioInfo

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Observaciones As String = "txt40"
    End Class
    Public Property Id As Int32
    Public Property Observaciones As String

    ''' <summary>
    ''' This is Nothing until assigned, so callers must create the list before adding lines.
    ''' </summary>
    Public Property Detalle As List(Of CLS_QueAprendioDETInfo)
End Class
End Namespace
