' Holds one department record with descriptive, cost-center, supervisor and company keys, a Double
' FACTOR_SD, and a list of CLS_DepartamentosDETInfo rows in Detalle. FieldNames maps each scalar
' property to its field string.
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
    ''' FieldNames has no entry for this list. It starts as Nothing, so a List must be assigned
    ''' before rows are added.
    ''' </summary>
    Public Property Detalle As List(Of CLS_DepartamentosDETInfo)

    Public Class FieldNames
        ''' <summary>
        ''' Written in lower case here, while other classes use "Num_Doc" or "NUM_DOC", so a
        ''' case-sensitive lookup must use this class's own constant.
        ''' </summary>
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
