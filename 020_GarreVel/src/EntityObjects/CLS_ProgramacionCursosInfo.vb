' Holds one course schedule record as plain properties with no behavior, and pairs each property
' with a same-named string constant in the nested FieldNames class, so other code can refer to a
' field by that key. The key prefixes line up with the property types: fha keys sit on DateTime
' properties, num keys on Double properties, and txt and cve keys on String properties.
Namespace EntityObjects
Public Class CLS_ProgramacionCursosInfo

    ''' <summary>
    ''' Constants only, so changing a key here changes it for every caller that reads the constant,
    ''' while the property names stay the same.
    ''' </summary>
    Public Class FieldNames

        Public Const Id As String = "Num_Doc"
        Public Const Descripcion As String = "txt451"
        Public Const Lugar As String = "txt452"
        Public Const Nombre As String = "txt453"
        Public Const FechaInicio As String = "fha454"
        Public Const FechaFin As String = "fha455"
        Public Const HoraInicial As String = "txt456"
        Public Const Estado As String = "txt457"
        Public Const Trabajadores As String = "txt458"
        Public Const ClaveCurso As String = "cve230"
        Public Const ClaveInstructor As String = "cve231"
        Public Const CupoMinimo As String = "num242"
        Public Const CupoMaximo As String = "num243"
        Public Const DuracionDias As String = "num244"
        Public Const DuracionHoras As String = "num245"
        Public Const CostoInstructor As String = "num256"
        Public Const Gastos As String = "num257"
        Public Const CostoporPersona As String = "num258"
        Public Const RecursosNecesarios As String = "num267"
        Public Const Evaluaciones As String = "num271"
    End Class
    ''' <summary>
    ''' Id is Int32, while every other numeric property here is Double, so capacities, durations and
    ''' costs can hold fractions.
    ''' </summary>
    Public Property Id As Int32
    Public Property Descripcion As String
    Public Property Lugar As String
    Public Property Nombre As String
    ''' <summary>
    ''' The two dates are independent: nothing here keeps FechaFin on or after FechaInicio, and
    ''' HoraInicial is kept as text rather than inside the DateTime.
    ''' </summary>
    Public Property FechaInicio As DateTime
    Public Property FechaFin As DateTime
    Public Property HoraInicial As String
    Public Property Estado As String
    Public Property Trabajadores As String
    Public Property ClaveCurso As String
    Public Property ClaveInstructor As String
    Public Property CupoMinimo As Double
    Public Property CupoMaximo As Double
    Public Property DuracionDias As Double
    Public Property DuracionHoras As Double
    Public Property CostoInstructor As Double
    Public Property Gastos As Double
    Public Property CostoporPersona As Double
    Public Property RecursosNecesarios As Double
    Public Property Evaluaciones As Double
End Class
End Namespace
