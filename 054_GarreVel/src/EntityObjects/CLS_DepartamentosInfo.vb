' Holds one department record as plain properties, with a nested Detalle list of detail rows, and
' pairs each scalar property with the string name of its stored field through the nested
' FieldNames constants.
Namespace EntityObjects
Public Class CLS_DepartamentosInfo
    Public Property Id As Integer
    Public Property Descripcion As String
    Public Property Clave As String
    Public Property Centrodecostos As String
    Public Property Cuentacontable As String
    Public Property Descripcioncentro As String
    Public Property Claveempresa As String
    Public Property Refunica As Integer
    Public Property Clavesupervisor As String
    Public Property CVE_DIVISION As String
    Public Property Conceptos As String
    Public Property FACTOR_SD As Double
    ''' <summary>
    ''' Detail rows belong to this record; the property starts as Nothing, so a caller must assign a
    ''' list before adding rows to it.
    ''' </summary>
    Public Property Detalle As List(Of CLS_DepartamentosDETInfo)

    ''' <summary>
    ''' Constant names mirror the property names one for one, but Detalle has no entry.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "num_doc"
        Public Const Descripcion As String = "txt2"
        Public Const Clave As String = "cve3"
        Public Const Centrodecostos As String = "cve4"
        Public Const Cuentacontable As String = "txt3"
        Public Const Descripcioncentro As String = "txt567"
        Public Const Claveempresa As String = "clave_empresa"
        Public Const Refunica As String = "refunica"
        Public Const Clavesupervisor As String = "clave_supervisor"
        Public Const CVE_DIVISION As String = "CVE_DIVISION"
        Public Const Conceptos As String = "conceptos"
        Public Const FACTOR_SD As String = "FACTOR_SD"
    End Class
End Class
End Namespace
