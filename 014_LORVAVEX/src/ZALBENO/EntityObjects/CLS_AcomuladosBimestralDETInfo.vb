' Holds one concept's six bimonthly amounts, Bimestre1 through Bimestre6, under a ClaveConsepto
' key, and serves as the row type of the Detalle list in CLS_AcomuladosBimestralInfo. Each
' property only stores and returns its backing field, with no checks, and FieldNames pairs every
' property with a string key of the same member name.
Namespace ZALBENO.EntityObjects

Public Class CLS_AcomuladosBimestralDETInfo

    Private _Id As Integer
    Private _ClaveConsepto As String
    ''' <summary>
    ''' All six amounts are Doubles that start at 0, so an amount never set reads the same as a real
    ''' zero.
    ''' </summary>
    Private _Bimestre1 As Double
    Private _Bimestre2 As Double
    Private _Bimestre3 As Double
    Private _Bimestre4 As Double
    Private _Bimestre5 As Double
    Private _Bimestre6 As Double

    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property
    ''' <summary>
    ''' The field, the property and the FieldNames constant all use the spelling ClaveConsepto, so a
    ''' rename has to change all three together.
    ''' </summary>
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
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const ClaveConsepto As String = "cve211"
        ''' <summary>
        ''' The keys for Bimestre1 through Bimestre6 run num202 to num207 in property order, right
        ''' after the num201 key that CLS_AcomuladosBimestralInfo uses for Ano.
        ''' </summary>
        Public Const Bimestre1 As String = "num202"
        Public Const Bimestre2 As String = "num203"
        Public Const Bimestre3 As String = "num204"
        Public Const Bimestre4 As String = "num205"
        Public Const Bimestre5 As String = "num206"
        Public Const Bimestre6 As String = "num207"
    End Class
End Class

End Namespace
