' Holds one termination-classification catalog row for a company, with a classification key and a
' termination key; FieldNames gives each same-named property's table column.
Imports CFDIUB = CFDLib.BusinessRules.Utilities
Namespace EntityObjects
    Public Class CLS_ClasificacionBajaInfo

    'Propiedades

    Public Class FieldNames			'Nombres reales de los campos en la tabla
        Public Const Id As String = "Num_Doc"
        Public Const Descripcion As String = "txt169"
        Public Const ClaveClasificacion As String = "cve133"
        Public Const ClaveBaja As String = "cve351"
        ''' <summary>
        ''' Unlike the numbered txt and cve columns, the company key column is named plainly.
        ''' </summary>
        Public Const ClaveEmpresa As String = "cve_empresa"
    End Class

    #Region "Properties"

    Public Property Id As Integer
    Public Property Descripcion As String
    Public Property ClaveClasificacion As String
    Public Property ClaveBaja As String
    Public Property ClaveEmpresa As String

    #End Region

    End Class
End Namespace
