' Holds one disability-classification catalog row; FieldNames gives the table column behind each
' property of the same name, so column strings are defined once.
Imports CFDIUB = CFDLib.BusinessRules.Utilities
Namespace EntityObjects
    Public Class CLS_ClasificacionIncapacidadInfo

    'Propiedades

    Public Class FieldNames			'Nombres reales de los campos en la tabla
        Public Const Id As String = "Num_Doc"
        Public Const Descripcion As String = "txt203"
        Public Const Clave As String = "cve152"
    End Class

    #Region "Properties"

    Public Property Id As Integer
    Public Property Descripcion As String
    Public Property Clave As String

    #End Region

    End Class
End Namespace
