' Holds one job-change-cause catalog row tied to a company by CveEmpresa; FieldNames gives the
' table column for each property of the same name.
Imports CFDIUB = CFDLib.BusinessRules.Utilities
Namespace EntityObjects
    Public Class CLS_CausaCambioPuestoInfo

    'Propiedades

    Public Class FieldNames			'Nombres reales de los campos en la tabla
        Public Const Id As String = "Num_Doc"
        Public Const Descripcion As String = "txt229"
        Public Const Clave As String = "cve154"
        Public Const CveEmpresa As String = "cve_empresa"
    End Class

    #Region "Properties"

    Public Property Id As Integer
    Public Property Descripcion As String
    Public Property Clave As String
    ''' <summary>
    ''' Company key, kept as text like the other keys.
    ''' </summary>
    Public Property CveEmpresa As String

    #End Region

    End Class
End Namespace
