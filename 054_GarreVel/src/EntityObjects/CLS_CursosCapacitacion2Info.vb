' Holds one training course record in memory. Each property only stores and returns its private
' field, with no validation or conversion. The nested FieldNames class gives the storage field
' name for each scalar property, so code that loads or saves the record can refer to those names
' through the constants. The detalle list carries the child detail entries and has no field-name
' constant.
Namespace EntityObjects
Public Class CLS_CursosCapacitacion2Info
    Private _Id As Int32
    Private _Descripcion As String
    Private _Requisitos As String
    Private _ValorCurricular As String
    Private _Clave As String
    Private _Tipo As String
    Private _Obligatorio As String
    ''' <summary>
    ''' The quota limits are kept as Double, and nothing here checks that CupoMinimo is at most
    ''' CupoMaximo or that either is non-negative.
    ''' </summary>
    Private _CupoMinimo As Double
    Private _CupoMaximo As Double
    Private _Conocimientos As Double
    Private _Observaciones As String
    Private _RecursosNecesarios As Double
    ''' <summary>
    ''' The detalle list starts as Nothing, because no constructor or initializer creates it, so a
    ''' caller must assign a list before adding entries to it.
    ''' </summary>
    Private _detalle As System.Collections.Generic.List(Of CLS_CursosCapacitacion2DETInfo)

    Public Property Id() As Int32
        Get
            Return _Id
        End Get
        Set(ByVal value As Int32)
            _Id = value
        End Set
    End Property

    Public Property Descripcion() As String
        Get
            Return _Descripcion
        End Get
        Set(ByVal value As String)
            _Descripcion = value
        End Set
    End Property

    Public Property Requisitos() As String
        Get
            Return _Requisitos
        End Get
        Set(ByVal value As String)
            _Requisitos = value
        End Set
    End Property

    Public Property ValorCurricular() As String
        Get
            Return _ValorCurricular
        End Get
        Set(ByVal value As String)
            _ValorCurricular = value
        End Set
    End Property

    Public Property Clave() As String
        Get
            Return _Clave
        End Get
        Set(ByVal value As String)
            _Clave = value
        End Set
    End Property

    Public Property Tipo() As String
        Get
            Return _Tipo
        End Get
        Set(ByVal value As String)
            _Tipo = value
        End Set
    End Property

    Public Property Obligatorio() As String
        Get
            Return _Obligatorio
        End Get
        Set(ByVal value As String)
            _Obligatorio = value
        End Set
    End Property

    Public Property CupoMinimo() As Double
        Get
            Return _CupoMinimo
        End Get
        Set(ByVal value As Double)
            _CupoMinimo = value
        End Set
    End Property

    Public Property CupoMaximo() As Double
        Get
            Return _CupoMaximo
        End Get
        Set(ByVal value As Double)
            _CupoMaximo = value
        End Set
    End Property

    Public Property Conocimientos() As Double
        Get
            Return _Conocimientos
        End Get
        Set(ByVal value As Double)
            _Conocimientos = value
        End Set
    End Property

    Public Property Observaciones() As String
        Get
            Return _Observaciones
        End Get
        Set(ByVal value As String)
            _Observaciones = value
        End Set
    End Property

    Public Property RecursosNecesarios() As Double
        Get
            Return _RecursosNecesarios
        End Get
        Set(ByVal value As Double)
            _RecursosNecesarios = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the stored list instance itself, so a caller who adds or removes entries
    ''' changes this record's details directly.
    ''' </summary>
    Public Property detalle() As System.Collections.Generic.List(Of CLS_CursosCapacitacion2DETInfo)
        Get
            Return _detalle
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of CLS_CursosCapacitacion2DETInfo))
            _detalle = value
        End Set
    End Property


    ''' <summary>
    ''' Changing one of these strings changes which stored field is read or written for every caller
    ''' that uses the constant. Id is the only name here without a type prefix.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "num_doc"
        Public Const Descripcion As String = "txt34"
        Public Const Requisitos As String = "txt35"
        Public Const ValorCurricular As String = "txt36"
        Public Const Clave As String = "cve44"
        Public Const Tipo As String = "cve45"
        Public Const Obligatorio As String = "cve46"
        Public Const CupoMinimo As String = "num41"
        Public Const CupoMaximo As String = "num42"
        Public Const Conocimientos As String = "num43"
        ''' <summary>
        ''' txt42 here and num42 for CupoMaximo differ only in their prefix, so the full string is
        ''' needed to tell the two fields apart.
        ''' </summary>
        Public Const Observaciones As String = "txt42"
        Public Const RecursosNecesarios As String = "num44"
    End Class

End Class
End Namespace
