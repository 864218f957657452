' Holds one job position record as plain properties with no behavior, and the nested FieldNames
' class gives a string key for each field. Most keys follow a prefix pattern that matches the
' property type (txt and cve for String, num for Double). The company, department, reference and
' union fee keys are plain lowercase words instead.
Namespace EntityObjects
Public Class CLS_PuestosInfo

    Public Class FieldNames
        ''' <summary>
        ''' This key is lowercase, unlike the mixed-case Num_Doc key used by some other entities in
        ''' this namespace.
        ''' </summary>
        Public Const Id As String = "num_doc"
        Public Const Descripcion As String = "txt6"
        Public Const NiveldeSueldo As String = "txt7"
        Public Const Clave As String = "cve10"
        Public Const SueldoBase As String = "num9"
        Public Const PlazasDisponibles As String = "num10"
        Public Const CuentaContable As String = "txt236"
        Public Const ActividadPuesto1 As String = "txt237"
        Public Const ActividadPuesto2 As String = "txt238"
        Public Const TipoTrabajador As String = "txt342"
        Public Const Talentos As String = "num275"
        Public Const Limitaciones As String = "txt510"
        Public Const Clave_empresa As String = "clave_empresa"
        Public Const Clave_depto As String = "clave_depto"
        Public Const Refunica As String = "refunica"
        Public Const Cuota_sindical As String = "cuota_sindical"
        Public Const CVE_STPS_OCUPACION As String = "CVE_STPS_OCUPACION"
        ''' <summary>
        ''' The five Proy_ keys have no property with a matching name on this class, so this object
        ''' does not carry a value for them.
        ''' </summary>
        Public Const Proy_Importe As String = "Proy_Importe"
        Public Const Proy_Dias As String = "Proy_Dias"
        Public Const Proy_Horas As String = "Proy_Horas"
        Public Const Proy_PDom As String = "Proy_PDom"
        Public Const Proy_CExtra As String = "Proy_CExtra"
    End Class

    Public Property Id As Int32
    Public Property Descripcion As String
    Public Property NiveldeSueldo As String
    Public Property Clave As String
    Public Property SueldoBase As Double
    Public Property PlazasDisponibles As Double
    Public Property CuentaContable As String
    Public Property ActividadPuesto1 As String
    Public Property ActividadPuesto2 As String
    Public Property TipoTrabajador As String
    Public Property Talentos As Double
    Public Property Limitaciones As String
    Public Property Clave_empresa As String
    Public Property Clave_depto As String
    ''' <summary>
    ''' Refunica is the only Integer besides Id; the other numeric properties here are Double.
    ''' </summary>
    Public Property Refunica As Integer
    Public Property Cuota_sindical As Double
    Public Property CVE_STPS_OCUPACION As String

End Class

End Namespace
