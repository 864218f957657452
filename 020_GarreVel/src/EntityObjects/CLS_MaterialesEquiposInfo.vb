' Holds a single flat record with no Detalle list, unlike the header classes beside it. It carries
' a key, a description, a unit, a type and three numeric values. Each property stores its value
' unchanged. FieldNames gives each property's column, with Id on the shared "Num_Doc" name.
Namespace EntityObjects
    Public Class CLS_MaterialesEquiposInfo
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Descripcion As String = "txt247"
            Public Const Medida As String = "txt248"
            Public Const TipoMaterial As String = "txt249"
            Public Const Clave As String = "cve162"
            Public Const UnidadaControlar As String = "num119"
            Public Const Expira As String = "num120"
            Public Const Precio As String = "num121"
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
        ''' Descripcion, Medida and TipoMaterial accept any string, including Nothing, which is also
        ''' their value on a new object.
        ''' </summary>
        Private _Descripcion As String
        Public Property Descripcion() As String
            Get
                Return _Descripcion
            End Get
            Set(ByVal Value As String)
                _Descripcion = Value
            End Set
        End Property
        Private _Medida As String
        Public Property Medida() As String
            Get
                Return _Medida
            End Get
            Set(ByVal Value As String)
                _Medida = Value
            End Set
        End Property
        Private _TipoMaterial As String
        Public Property TipoMaterial() As String
            Get
                Return _TipoMaterial
            End Get
            Set(ByVal Value As String)
                _TipoMaterial = Value
            End Set
        End Property
        Private _Clave As String
        Public Property Clave() As String
            Get
                Return _Clave
            End Get
            Set(ByVal Value As String)
                _Clave = Value
            End Set
        End Property
        ''' <summary>
        ''' UnidadaControlar and Expira are Doubles, not Booleans or dates, so the meaning of a
        ''' value is set by the code that reads them. Both read as 0 when unset.
        ''' </summary>
        Private _UnidadaControlar As Double
        Public Property UnidadaControlar() As Double
            Get
                Return _UnidadaControlar
            End Get
            Set(ByVal Value As Double)
                _UnidadaControlar = Value
            End Set
        End Property
        Private _Expira As Double
        Public Property Expira() As Double
            Get
                Return _Expira
            End Get
            Set(ByVal Value As Double)
                _Expira = Value
            End Set
        End Property
        ''' <summary>
        ''' Precio has no currency or precision handling. As a Double it accepts negative values and
        ''' can carry binary rounding error after arithmetic.
        ''' </summary>
        Private _Precio As Double
        Public Property Precio() As Double
            Get
                Return _Precio
            End Get
            Set(ByVal Value As Double)
                _Precio = Value
            End Set
        End Property
    End Class
End Namespace
