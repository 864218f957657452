Namespace EntityObjects

#Region " CLS_AcomulaContratos.vb "

	Public Class CLS_AcomulaContratosInfo
		Private _Id As Int32
        Private _Descripcion As String

        ''' <summary>
        ''' This list is not initialised, so Detalle returns Nothing until a caller assigns one;
        ''' adding rows before that throws a NullReferenceException.
        ''' </summary>
        Private _Detalle As List(Of CLS_AcomulaContratosDETInfo)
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
        Public Property Detalle() As List(Of CLS_AcomulaContratosDETInfo)
            Get
                Return _Detalle
            End Get
            Set(ByVal value As List(Of CLS_AcomulaContratosDETInfo))
                _Detalle = value
            End Set
        End Property
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Descripcion As String = "txt390"
        End Class
	End Class
#End Region


End Namespace
