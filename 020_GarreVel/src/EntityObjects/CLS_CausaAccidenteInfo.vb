' Holds one accident-cause catalog row with a key and an origin; each FieldNames constant names
' the table column for the property of the same name, keeping column strings in one place.
Imports CFDIUB = CFDLib.BusinessRules.Utilities
Namespace EntityObjects
    Public Class CLS_CausaAccidenteInfo

        'Propiedades

        Public Class FieldNames			'Nombres reales de los campos en la tabla
            Public Const Id As String = "num_doc"
            Public Const Descripcion As String = "txt21"
            Public Const Clave As String = "cve30"
            Public Const Origen As String = "cve31"
        End Class

#Region "Properties"

        Public Property Id As Integer
        Public Property Descripcion As String
        Public Property Clave As String
        Public Property Origen As String

#End Region

    End Class
End Namespace
