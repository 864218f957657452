' Describes one detail row that sits under a CLS_KardexIndCursosInfo header through that class's
' Detalle list. A row holds a course key, a description, a state, a date, an Aprobado text, a note
' and a Double Calificacion. The properties are plain field-backed get/set pairs with no
' validation, and FieldNames gives each one its string key.
Namespace EntityObjects
Public Class CLS_KardexIndCursosDETInfo
    Public Sub New()
    End Sub
    Public Class FieldNames
        ' Campos Generales 
        Public Const Id As String = "Num_Doc"
        ' Diferentes Campos
        Public Const Estado As String = "txt408"
        Public Const Descripcion As String = "txt409"
        Public Const Fecha1 As String = "fha410"
        Public Const Aprobado As String = "txt411"
        Public Const Nota As String = "txt412"
        Public Const ClaveCurso As String = "cve219"
        Public Const Calificacion As String = "num218"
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
    Private _Estado As String
    Public Property Estado() As String
        Get
            Return _Estado
        End Get
        Set(ByVal Value As String)
            _Estado = Value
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
    ''' <summary>
    ''' Fecha1 defaults to Date.MinValue until set, so an unassigned date reads back as that value.
    ''' </summary>
    Private _Fecha1 As Date
    Public Property Fecha1() As Date
        Get
            Return _Fecha1
        End Get
        Set(ByVal Value As Date)
            _Fecha1 = Value
        End Set
    End Property
    ''' <summary>
    ''' Aprobado is free text rather than a Boolean, so no fixed set of values is enforced, and it
    ''' is never checked against Calificacion.
    ''' </summary>
    Private _Aprobado As String
    Public Property Aprobado() As String
        Get
            Return _Aprobado
        End Get
        Set(ByVal Value As String)
            _Aprobado = Value
        End Set
    End Property
    Private _Nota As String
    Public Property Nota() As String
        Get
            Return _Nota
        End Get
        Set(ByVal Value As String)
            _Nota = Value
        End Set
    End Property
    Private _ClaveCurso As String
    Public Property ClaveCurso() As String
        Get
            Return _ClaveCurso
        End Get
        Set(ByVal Value As String)
            _ClaveCurso = Value
        End Set
    End Property
    ''' <summary>
    ''' Calificacion accepts any Double, and no range is checked here.
    ''' </summary>
    Private _Calificacion As Double
    Public Property Calificacion() As Double
        Get
            Return _Calificacion
        End Get
        Set(ByVal Value As Double)
            _Calificacion = Value
        End Set
    End Property
End Class
End Namespace
