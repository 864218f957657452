' Holds one categorization entry as an integer Id plus string properties, and the nested
' FieldNames gives the column name for each property, with Id mapping to Num_Doc.
Imports System.Data.SqlClient
Namespace EntityObjects
Public Class CLS_CategorizacionMovsAfiliatoriosInfo

    ' <summary>
    ' Descripción de CLS_CategorizacionMovsAfiliatorios
    ' </summary>

    Public Sub New()
    End Sub

    Public Property Id() As Integer
    Public Property Descripcion() As String
    Public Property Clasificacion() As String
    Public Property Clave() As String
    Public Property Informacion() As String

        Public Class FieldNames
            Public Const Id = "Num_Doc"
        Public Const Descripcion = "txt232"
        Public Const Clasificacion = "txt233"
        Public Const Clave = "cve155"
        Public Const Informacion = "txt235"
    End Class

End Class
End Namespace
