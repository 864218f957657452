' Holds a notes header with description text and its dated entries.
Imports System.Collections.Generic
Namespace EntityObjects
Public Class CLS_RegistroNotasInfo

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Descripcion As String = "txt158"
    End Class
    Public Property Id As Int32
    Public Property Descripcion As String

    ''' <summary>
    ''' This is Nothing until assigned, so create the list before adding entries.
    ''' </summary>
    Public Property Detalle As List(Of CLS_RegistroNotasDETInfo)
End Class
End Namespace
