' Holds one exempt-concept catalog row with two keys and a type; FieldNames gives the table column
' for each property of the same name.
Imports CFDIUB = CFDLib.BusinessRules.Utilities
Namespace EntityObjects
    Public Class CLS_ConceptosExcentosInfo

    'Propiedades

    Public Class FieldNames			'Nombres reales de los campos en la tabla
        Public Const Id As String = "Num_Doc"
        Public Const Descripcion As String = "txt88"
        ''' <summary>
        ''' ClaveExcentos comes from a txt column, not a cve one like Clave.
        ''' </summary>
        Public Const ClaveExcentos As String = "txt89"
        Public Const Clave As String = "cve106"
        Public Const TIPO As String = "TIPO"

    End Class

    #Region "Properties"

    Public Property Id As Integer
    Public Property Descripcion As String
    Public Property ClaveExcentos As String
    Public Property Clave As String
    Public Property TIPO As String

    #End Region

    End Class
End Namespace
