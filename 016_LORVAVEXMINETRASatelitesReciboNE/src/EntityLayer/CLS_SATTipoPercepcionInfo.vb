' Holds one entry with a key, a description and a grouping value as unchecked read-write string
' properties. The nested FieldName class has one constant for each property, holding that
' property's name.
Namespace EntityLayer
    Public Class CLS_SATTipoPercepcionInfo
#Region "Atributos"
        ''' <summary>
        ''' All three fields start as Nothing, and the setters store Nothing or empty strings
        ''' exactly as given, so readers cannot assume a value is present.
        ''' </summary>
        Private _Clave As String
        Private _Descripcion As String
        Private _AgrupadorSAT As String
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
#End Region

#Region "Clase FieldName"
        Public Class FieldName
            Public Const Clave As String = "Clave"
            Public Const Descripcion As String = "Descripcion"
            Public Const AgrupadorSAT As String = "AgrupadorSAT"
        End Class
#End Region
    End Class
End Namespace
