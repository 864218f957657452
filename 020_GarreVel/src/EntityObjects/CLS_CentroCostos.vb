' Holds one cost-center catalog row; FieldNames gives the table column for each property of the
' same name.
Imports CFDIUB = CFDLib.BusinessRules.Utilities

Namespace EntityObjects
    Public Class CLS_CentroCostosInfo

    'Propiedades

    Public Class FieldNames			'Nombres reales de los campos en la tabla
        Public Const Id As String = "num_doc"
        Public Const Descripcion As String = "txt1"
        Public Const Clave As String = "cve1"
        Public Const Cuenta As String = "cve2"
            ''' <summary>
            ''' From here the column names equal the property names, unlike the numbered txt and cve
            ''' columns above.
            ''' </summary>
            Public Const clave_empresa As String = "clave_empresa"
            Public Const refunica As String = "refunica"
            Public Const CVE_FIDEICOMISO As String = "CVE_FIDEICOMISO"
        End Class

        #Region "Properties"

        Public Property Id As Integer
        Public Property Descripcion As String
        Public Property Clave As String
        Public Property Cuenta As String
    Public Property clave_empresa As String
    ''' <summary>
    ''' refunica is held as an Integer, the only whole-number value besides Id.
    ''' </summary>
    Public Property refunica As Integer
    Public Property CVE_FIDEICOMISO As String
    #End Region

    End Class
End Namespace
