' Holds one absence-cause catalog row, keeping the property values and, in FieldNames, the table
' column behind each property of the same name, so each column string is defined once.
Imports CFDIUB = CFDLib.BusinessRules.Utilities
Namespace EntityObjects
    Public Class CLS_CausaAusentismoInfo

        'Propiedades

        Public Class FieldNames			'Nombres reales de los campos en la tabla
            Public Const Id As String = "Num_Doc"
            Public Const Clave As String = "cve186"
            Public Const Descripcion As String = "txt341"
        End Class

#Region "Properties"

        Public Property Id As Integer
        Public Property Clave As String
        Public Property Descripcion As String

#End Region

    End Class
End Namespace
