' Describes one shift as a plain object: eight fields behind read/write properties that store and
' return values unchanged, plus a FieldNames class mapping each property to a string key. Entry
' and exit times and hours worked are all kept as Strings, so nothing here parses, orders or
' checks them.
Namespace EntityObjects
Public Class CLS_TurnosInfo
    Private _Id As Integer
    Private _Descripcion As String
    ''' <summary>
    ''' Entrada1/Salida1 and Entrada2/Salida2 are independent strings. Nothing checks that an exit
    ''' follows its entry or that the second pair is filled when the first is.
    ''' </summary>
    Private _Entrada1 As String
    Private _Entrada2 As String
    Private _Salida1 As String
    Private _Salida2 As String
    ''' <summary>
    ''' HorasTrabajadas is not derived from the entry and exit times. It holds whatever text is
    ''' assigned, so a sum over shifts needs a conversion by the caller.
    ''' </summary>
    Private _HorasTrabajadas As String
    Private _Clave As String
    ''' <summary>
    ''' Only Id's key resembles its property name; the others map to keys such as "txt18" and
    ''' "cve24". The constants, not the property names, are what must be used when looking values up
    ''' by key.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Descripcion As String = "txt18"
        Public Const Entrada1 As String = "txt334"
        Public Const Entrada2 As String = "txt335"
        Public Const Salida1 As String = "txt336"
        Public Const Salida2 As String = "txt337"
        Public Const HorasTrabajadas As String = "txt338"
        Public Const Clave As String = "cve24"
    End Class
    Public Property Id() As Integer
        Get
            Return Me._Id
        End Get
        Set(ByVal Value As Integer)
            Me._Id = Value
        End Set
    End Property
    Public Property Descripcion() As String
        Get
            Return Me._Descripcion
        End Get
        Set(ByVal Value As String)
            Me._Descripcion = Value
        End Set
    End Property
    Public Property Entrada1() As String
        Get
            Return Me._Entrada1
        End Get
        Set(ByVal Value As String)
            Me._Entrada1 = Value
        End Set
    End Property
    Public Property Entrada2() As String
        Get
            Return Me._Entrada2
        End Get
        Set(ByVal Value As String)
            Me._Entrada2 = Value
        End Set
    End Property
    Public Property Salida1() As String
        Get
            Return Me._Salida1
        End Get
        Set(ByVal Value As String)
            Me._Salida1 = Value
        End Set
    End Property
    Public Property Salida2() As String
        Get
            Return Me._Salida2
        End Get
        Set(ByVal Value As String)
            Me._Salida2 = Value
        End Set
    End Property
    Public Property HorasTrabajadas() As String
        Get
            Return Me._HorasTrabajadas
        End Get
        Set(ByVal Value As String)
            Me._HorasTrabajadas = Value
        End Set
    End Property
    Public Property Clave() As String
        Get
            Return Me._Clave
        End Get
        Set(ByVal Value As String)
            Me._Clave = Value
        End Set
    End Property

End Class
End Namespace
