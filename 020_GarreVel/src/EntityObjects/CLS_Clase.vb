Imports CFDIUB = CFDLib.BusinessRules.Utilities
Namespace EntityObjects
    ''' <summary>
    ''' Holds only an id and the class code from column "cve182".
    ''' </summary>
    Public Class CLS_ClaseInfo

    'Propiedades

    Public Class FieldNames			'Nombres reales de los campos en la tabla
        Public Const Id As String = "Num_Doc"
        Public Const Clase As String = "cve182"
    End Class

    #Region "Properties"

    Public Property Id As Integer
    Public Property Clase As String

    #End Region

    End Class
End Namespace
