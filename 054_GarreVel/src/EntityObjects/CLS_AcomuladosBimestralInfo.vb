Namespace EntityObjects

#Region " CLS_AcomuladosBimestral.vb "

	Public Class CLS_AcomuladosBimestralInfo
		Private _Id As Int32
        Private _ClaveTrabajador As String
        ''' <summary>
        ''' The year is stored as a Double, not an integer type.
        ''' </summary>
        Private _Ano As Double
        ''' <summary>
        ''' This list is not initialised here, so Detalle stays Nothing until it is assigned.
        ''' </summary>
        Private _Detalle As List(Of CLS_AcomuladosBimestralDETInfo)
        Public Property Id() As Int32
            Get
                Return _Id
            End Get
            Set(ByVal value As Int32)
                _Id = value
            End Set
        End Property
        Public Property ClaveTrabajador() As String
            Get
                Return _ClaveTrabajador
            End Get
            Set(ByVal value As String)
                _ClaveTrabajador = value
            End Set
        End Property
        Public Property Ano() As Double
            Get
                Return _Ano
            End Get
            Set(ByVal value As Double)
                _Ano = value
            End Set
        End Property
        Public Property Detalle() As List(Of CLS_AcomuladosBimestralDETInfo)
            Get
                Return _Detalle
            End Get
            Set(ByVal value As List(Of CLS_AcomuladosBimestralDETInfo))
                _Detalle = value
            End Set
        End Property
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const ClaveTrabajador As String = "CLAVE_TRABAJADOR"
            Public Const Ano As String = "ANIO"
            ''' <summary>
            ''' ClaveConcepto and the Bimestre constants match properties of the detail class rather
            ''' than this one. Tipo, Empresa and Clave_SAT have no property on either class.
            ''' </summary>
            Public Const ClaveConcepto As String = "CLAVE_CONCEPTO"
            Public Const Bimestre1 As String = "Bimestre_1"
            Public Const Bimestre2 As String = "Bimestre_2"

        Public Const Bimestre3 As String = "Bimestre_3"
        Public Const Bimestre4 As String = "Bimestre_4"
        Public Const Bimestre5 As String = "Bimestre_5"

        Public Const Bimestre6 As String = "Bimestre_6"
        Public Const Tipo As String = "Tipo"
        Public Const Empresa As String = "clave_empresa"
        Public Const Clave_SAT As String = "clave_sat"

        End Class
	End Class
#End Region


End Namespace
