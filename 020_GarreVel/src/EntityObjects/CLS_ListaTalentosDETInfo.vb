' Holds one row of CLS_ListaTalentosInfo.Detalle: an Id, a second description, a Talento key and a
' Porcentaje. FieldNames gives the column for each, and no property validates its value.
Namespace EntityObjects
    Public Class CLS_ListaTalentosDETInfo
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Descripcion2 As String = "txt508"
            Public Const Talento As String = "cve259"
            Public Const Porcentaje As String = "num274"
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
        Private _Descripcion2 As String
        Public Property Descripcion2() As String
            Get
                Return _Descripcion2
            End Get
            Set(ByVal Value As String)
                _Descripcion2 = Value
            End Set
        End Property
        Private _Talento As String
        Public Property Talento() As String
            Get
                Return _Talento
            End Get
            Set(ByVal Value As String)
                _Talento = Value
            End Set
        End Property
        ''' <summary>
        ''' Porcentaje has no range check, so nothing here limits the value or fixes its scale. When
        ''' unset it reads as 0.
        ''' </summary>
        Private _Porcentaje As Double
        Public Property Porcentaje() As Double
            Get
                Return _Porcentaje
            End Get
            Set(ByVal Value As Double)
                _Porcentaje = Value
            End Set
        End Property
    End Class
End Namespace
