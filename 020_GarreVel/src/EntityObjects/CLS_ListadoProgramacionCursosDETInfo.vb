' Holds one row of CLS_ListadoProgramacionCursosInfo.Detalle: dates, place, course and instructor
' keys, durations, capacity limits, costs and a status. Every value is stored exactly as set, and
' the class derives nothing. DurDias is not computed from FechaInicio and FechaTermino, and no
' total is built from CostoInstructor, CostoxPersona and Gastos. FieldNames pairs each property
' with its column. The numeric Curso (num248) is separate from the text key ClavedeCurso (cve233).
Namespace EntityObjects
    Public Class CLS_ListadoProgramacionCursosDETInfo
        ''' <summary>
        ''' The fha columns back the two Date properties, the num columns back the Double ones, and
        ''' the txt and cve columns back the Strings. A new field should keep that pairing between
        ''' prefix and type.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const FechaInicio As String = "fha469"
            Public Const Descripcion As String = "txt470"
            Public Const Nombre As String = "txt471"
            Public Const FechaTermino As String = "fha472"
            Public Const Lugar As String = "txt474"
            Public Const ClavedeCurso As String = "cve233"
            Public Const ClaveInstructor As String = "cve234"
            Public Const Curso As String = "num248"
            Public Const DurHoras As String = "num249"
            Public Const DurDias As String = "num250"
            Public Const CupoMinimo As String = "num251"
            Public Const CupoMaximo As String = "num252"
            Public Const CostoInstructor As String = "num253"
            Public Const CostoxPersona As String = "num254"
            Public Const Gastos As String = "num255"
            Public Const Estatus As String = "txt475"
        End Class
        Private _Id As Integer
        Public Property Id() As Integer
            Get
                Return _Id
            End Get
            Set(ByVal Value As Integer)
                _Id = Value
            End Set
        End Property
        ''' <summary>
        ''' Unset dates read as Date.MinValue, so a row with no dates loaded cannot be told apart by
        ''' checking for Nothing.
        ''' </summary>
        Private _FechaInicio As Date
        Public Property FechaInicio() As Date
            Get
                Return _FechaInicio
            End Get
            Set(ByVal Value As Date)
                _FechaInicio = Value
            End Set
        End Property
        Private _Descripcion As String
        Public Property Descripcion() As String
            Get
                Return _Descripcion
            End Get
            Set(ByVal Value As String)
                _Descripcion = Value
            End Set
        End Property
        Private _Nombre As String
        Public Property Nombre() As String
            Get
                Return _Nombre
            End Get
            Set(ByVal Value As String)
                _Nombre = Value
            End Set
        End Property
        ''' <summary>
        ''' Nothing here keeps FechaTermino on or after FechaInicio.
        ''' </summary>
        Private _FechaTermino As Date
        Public Property FechaTermino() As Date
            Get
                Return _FechaTermino
            End Get
            Set(ByVal Value As Date)
                _FechaTermino = Value
            End Set
        End Property
        Private _Lugar As String
        Public Property Lugar() As String
            Get
                Return _Lugar
            End Get
            Set(ByVal Value As String)
                _Lugar = Value
            End Set
        End Property
        Private _ClavedeCurso As String
        Public Property ClavedeCurso() As String
            Get
                Return _ClavedeCurso
            End Get
            Set(ByVal Value As String)
                _ClavedeCurso = Value
            End Set
        End Property
        Private _ClaveInstructor As String
        Public Property ClaveInstructor() As String
            Get
                Return _ClaveInstructor
            End Get
            Set(ByVal Value As String)
                _ClaveInstructor = Value
            End Set
        End Property
        Private _Curso As Double
        Public Property Curso() As Double
            Get
                Return _Curso
            End Get
            Set(ByVal Value As Double)
                _Curso = Value
            End Set
        End Property
        ''' <summary>
        ''' DurHoras and DurDias are independent Doubles, and setting one never updates the other.
        ''' Callers that change one must also set the other themselves if the two need to agree.
        ''' </summary>
        Private _DurHoras As Double
        Public Property DurHoras() As Double
            Get
                Return _DurHoras
            End Get
            Set(ByVal Value As Double)
                _DurHoras = Value
            End Set
        End Property
        Private _DurDias As Double
        Public Property DurDias() As Double
            Get
                Return _DurDias
            End Get
            Set(ByVal Value As Double)
                _DurDias = Value
            End Set
        End Property
        ''' <summary>
        ''' CupoMinimo is not checked against CupoMaximo, so a minimum above the maximum is stored
        ''' as given.
        ''' </summary>
        Private _CupoMinimo As Double
        Public Property CupoMinimo() As Double
            Get
                Return _CupoMinimo
            End Get
            Set(ByVal Value As Double)
                _CupoMinimo = Value
            End Set
        End Property
        Private _CupoMaximo As Double
        Public Property CupoMaximo() As Double
            Get
                Return _CupoMaximo
            End Get
            Set(ByVal Value As Double)
                _CupoMaximo = Value
            End Set
        End Property
        ''' <summary>
        ''' The costs are Doubles, so arithmetic on them can carry binary rounding error; for
        ''' example, 0.1 + 0.2 evaluates to 0.30000000000000004. Round before displaying or
        ''' comparing amounts.
        ''' </summary>
        Private _CostoInstructor As Double
        Public Property CostoInstructor() As Double
            Get
                Return _CostoInstructor
            End Get
            Set(ByVal Value As Double)
                _CostoInstructor = Value
            End Set
        End Property
        Private _CostoxPersona As Double
        Public Property CostoxPersona() As Double
            Get
                Return _CostoxPersona
            End Get
            Set(ByVal Value As Double)
                _CostoxPersona = Value
            End Set
        End Property
        Private _Gastos As Double
        Public Property Gastos() As Double
            Get
                Return _Gastos
            End Get
            Set(ByVal Value As Double)
                _Gastos = Value
            End Set
        End Property
        ''' <summary>
        ''' Estatus is free text with no list of allowed values here, so any string is accepted,
        ''' including Nothing.
        ''' </summary>
        Private _Estatus As String
        Public Property Estatus() As String
            Get
                Return _Estatus
            End Get
            Set(ByVal Value As String)
                _Estatus = Value
            End Set
        End Property
    End Class
End Namespace
