' Holds one separation-cause catalog row; FieldNames gives the table column behind each property
' of the same name, keeping column strings in one place.
Imports CFDIUB = CFDLib.BusinessRules.Utilities

Namespace EntityObjects
    Public Class CLS_CausasSeparacionInfo

    'Propiedades

    Public Class FieldNames			'Nombres reales de los campos en la tabla
        Public Const Id As String = "Num_Doc"
        Public Const ClavedeSeparacion As String = "cve332"
        Public Const Descripcion As String = "txt547"
    End Class

    #Region "Properties"

    Public Property Id As Integer
    Public Property ClavedeSeparacion As String
    Public Property Descripcion As String

    #End Region

    End Class
End Namespace
