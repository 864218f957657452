Namespace EntityObjects

#Region " CLS_AcomuladosBimestralDET.vb "

	Public Class CLS_AcomuladosBimestralDETInfo
        Private _Id As Int32
        Private _ClaveConsepto As String
        ''' <summary>
        ''' The six amounts are separate fields rather than an array, so code that needs the value
        ''' for a bimestre number must pick the property itself; for example, bimestre 3 reads
        ''' Bimestre3. Unset amounts read as 0.
        ''' </summary>
        Private _Bimestre1 As Double
        Private _Bimestre2 As Double
        Private _Bimestre3 As Double
        Private _Bimestre4 As Double
        Private _Bimestre5 As Double

        Private _Bimestre6 As Double
        Public Property Id() As Int32
            Get
                Return _Id
            End Get
            Set(ByVal value As Int32)
                _Id = value
            End Set
        End Property
        Public Property ClaveConsepto() As String
            Get
                Return _ClaveConsepto
            End Get
            Set(ByVal value As String)
                _ClaveConsepto = value
            End Set
        End Property
        Public Property Bimestre1() As Double
            Get
                Return _Bimestre1
            End Get
            Set(ByVal value As Double)
                _Bimestre1 = value
            End Set
        End Property
        Public Property Bimestre2() As Double
            Get
                Return _Bimestre2
            End Get
            Set(ByVal value As Double)
                _Bimestre2 = value
            End Set
        End Property

        Public Property Bimestre3() As Double
            Get
                Return _Bimestre3
            End Get
            Set(ByVal value As Double)
                _Bimestre3 = value
            End Set
        End Property
        Public Property Bimestre4() As Double
            Get
                Return _Bimestre4
            End Get
            Set(ByVal value As Double)
                _Bimestre4 = value
            End Set
        End Property
        Public Property Bimestre5() As Double
            Get
                Return _Bimestre5
            End Get
            Set(ByVal value As Double)
                _Bimestre5 = value
            End Set
        End Property

        Public Property Bimestre6() As Double
            Get
                Return _Bimestre6
            End Get
            Set(ByVal value As Double)
                _Bimestre6 = value
            End Set
        End Property
        ''' <summary>
        ''' These codes differ from the Bimestre_1 to Bimestre_6 and CLAVE_CONCEPTO names in
        ''' CLS_AcomuladosBimestralInfo.FieldNames, so a mapper must use the set that matches its
        ''' source.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const ClaveConsepto As String = "cve211"
            Public Const Bimestre1 As String = "num202"
            Public Const Bimestre2 As String = "num203"

            Public Const Bimestre3 As String = "num204"
            Public Const Bimestre4 As String = "num205"
            Public Const Bimestre5 As String = "num206"

            Public Const Bimestre6 As String = "num207"
        End Class
	End Class
#End Region


End Namespace
