' Holds one concept line of a settlement capture; CLS_CapturasFiniquitosInfo keeps a list of these
' in its Detalle property. Each member is a pass-through property with a FieldNames key, so every
' value, numbers included, is stored exactly as assigned.
Namespace EntityObjects
Public Class CLS_CapturasFiniquitosDETInfo
    Private _Id As Int32
    Private _ClaveConsepto As String
    Private _DescConsepto As String
    Private _MONTO As Double
    Private _DIAS As Double
    Private _HORAS As Double
    Private _TOTAL As Double
    Private _TIPO As String

    Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const ClaveConsepto As String = "cve339"
        Public Const DescConsepto As String = "txt563"
        Public Const MONTO As String = "num331"
        Public Const DIAS As String = "num332"
        Public Const HORAS As String = "num333"
        Public Const TOTAL As String = "num334"
        Public Const TIPO As String = "txt566"
    End Class

    Property Id As Int32
        Get
            Return _Id
        End Get
        Set(value As Int32)
            _Id = value
        End Set
    End Property

    Property ClaveConsepto As String
        Get
            Return _ClaveConsepto
        End Get
        Set(value As String)
            _ClaveConsepto = value
        End Set
    End Property

    Property DescConsepto As String
        Get
            Return _DescConsepto
        End Get
        Set(value As String)
            _DescConsepto = value
        End Set
    End Property

    ''' <summary>
    ''' MONTO, DIAS, HORAS and TOTAL are Doubles, so fractional days or hours are kept without
    ''' rounding, and an unset one reads 0.
    ''' </summary>
    Property MONTO As Double
        Get
            Return _MONTO
        End Get
        Set(value As Double)
            _MONTO = value
        End Set
    End Property

    Property DIAS As Double
        Get
            Return _DIAS
        End Get
        Set(value As Double)
            _DIAS = value
        End Set
    End Property

    Property HORAS As Double
        Get
            Return _HORAS
        End Get
        Set(value As Double)
            _HORAS = value
        End Set
    End Property

    ''' <summary>
    ''' TOTAL is stored, not derived, so setting MONTO, DIAS or HORAS leaves it unchanged and the
    ''' code filling the row must keep it consistent. For example, with MONTO 100 and DIAS 3
    ''' assigned and TOTAL never set, TOTAL still reads 0.
    ''' </summary>
    Property TOTAL As Double
        Get
            Return _TOTAL
        End Get
        Set(value As Double)
            _TOTAL = value
        End Set
    End Property

    ''' <summary>
    ''' TIPO is free text; no set of allowed values is checked here.
    ''' </summary>
    Property TIPO As String
        Get
            Return _TIPO
        End Get
        Set(value As String)
            _TIPO = value
        End Set
    End Property

End Class
End Namespace
