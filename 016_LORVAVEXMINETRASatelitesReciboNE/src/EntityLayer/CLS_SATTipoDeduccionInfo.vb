' Holds one entry with a key, a description, a grouping value and an end date, each as an
' unchecked read-write property over a private field. The nested FieldName class has one string
' constant for each property, and each constant holds the property's own name.
Namespace EntityLayer
    Public Class CLS_SATTipoDeduccionInfo
#Region "Atributos"
        Private _Clave As String
        Private _Descripcion As String
        Private _AgrupadorSAT As String
        Private _FechaFinVigencia As Date
#End Region
#Region "Propiedades"
        Public Property Clave() As String
            Get
                Return _Clave
            End Get
            Set(value As String)
                _Clave = value
            End Set
        End Property

        Public Property Descripcion() As String
            Get
                Return _Descripcion
            End Get
            Set(value As String)
                _Descripcion = value
            End Set
        End Property

        Public Property AgrupadorSAT() As String
            Get
                Return _AgrupadorSAT
            End Get
            Set(value As String)
                _AgrupadorSAT = value
            End Set
        End Property

        ''' <summary>
        ''' FechaFinVigencia is a non-nullable Date, so an entry whose end date was never set reads
        ''' as Date.MinValue rather than Nothing, and any comparison against it has to treat that
        ''' value as unset.
        ''' </summary>
        Public Property FechaFinVigencia() As Date
            Get
                Return _FechaFinVigencia
            End Get
            Set(value As Date)
                _FechaFinVigencia = value
            End Set
        End Property
#End Region

#Region "Clase FieldName"
        Public Class FieldName
            Public Const Clave As String = "Clave"
            Public Const Descripcion As String = "Descripcion"
            Public Const AgrupadorSAT As String = "AgrupadorSAT"
            Public Const FechaFinVigencia As String = "FechaFinVigencia"
        End Class
#End Region
    End Class
End Namespace
