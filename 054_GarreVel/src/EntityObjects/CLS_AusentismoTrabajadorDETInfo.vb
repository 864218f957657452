' Holds one detail row of a worker's absence record as plain get/set properties over private
' backing fields, plus a nested FieldNames class that pairs each property with a string key. No
' member computes, validates or converts anything, so a value read back is exactly the last value
' assigned, or the type default if it was never set. CLS_AusentismoTrabajadorInfo keeps a list of
' these rows in its Detalle property.
Namespace EntityObjects
Public Class CLS_AusentismoTrabajadorDETInfo
    Private _Id As Int32
    Private _Fecha As DateTime
    Private _TipoAusentismo As String
    Private _CausaAusentismo As String
    Private _Tiempo As Double
    Private _DescripcionAusentismo As String
    Private _DescripcionCausa As String
    Private _FechaFinal As DateTime
    Private _ClaveRama As String
    Private _Anticipadas As String
    Private _Periodo As String
    Private _Idinca As Int32

    ''' <summary>
    ''' Nothing in this class reads these constants; they are public so other code can look up a
    ''' property's key by name, and renaming a constant breaks every reference to it at compile
    ''' time.
    ''' </summary>
    Class FieldNames
        ''' <summary>
        ''' Id uses the key "Num_Doc", the same key CLS_AusentismoTrabajadorInfo uses for its own
        ''' Id.
        ''' </summary>
        Public Const Id As String = "Num_Doc"
        Public Const Fecha As String = "fha194"
        Public Const TipoAusentismo As String = "cve147"
        Public Const CausaAusentismo As String = "cve148"
        Public Const Tiempo As String = "num106"
        Public Const DescripcionAusentismo As String = "txt195"
        Public Const DescripcionCausa As String = "txt196"
        Public Const FechaFinal As String = "fha326"
        Public Const ClaveRama As String = "cve356"
        Public Const Anticipadas As String = "anticipadas"
        Public Const Periodo As String = "periodo"
        Public Const Idinca As String = "idinca"
    End Class

    Property Id As Int32
        Get
            Return _Id
        End Get
        Set(value As Int32)
            _Id = value
        End Set
    End Property

    ''' <summary>
    ''' Fecha and FechaFinal are independent: neither setter checks the other, so a FechaFinal
    ''' earlier than Fecha is stored as given, and an unset date reads back as DateTime.MinValue.
    ''' </summary>
    Property Fecha As DateTime
        Get
            Return _Fecha
        End Get
        Set(value As DateTime)
            _Fecha = value
        End Set
    End Property

    Property TipoAusentismo As String
        Get
            Return _TipoAusentismo
        End Get
        Set(value As String)
            _TipoAusentismo = value
        End Set
    End Property

    Property CausaAusentismo As String
        Get
            Return _CausaAusentismo
        End Get
        Set(value As String)
            _CausaAusentismo = value
        End Set
    End Property

    ''' <summary>
    ''' Tiempo is a Double with no range check, so zero, negative and fractional values are all kept
    ''' exactly as assigned.
    ''' </summary>
    Property Tiempo As Double
        Get
            Return _Tiempo
        End Get
        Set(value As Double)
            _Tiempo = value
        End Set
    End Property

    Property DescripcionAusentismo As String
        Get
            Return _DescripcionAusentismo
        End Get
        Set(value As String)
            _DescripcionAusentismo = value
        End Set
    End Property

    Property DescripcionCausa As String
        Get
            Return _DescripcionCausa
        End Get
        Set(value As String)
            _DescripcionCausa = value
        End Set
    End Property

    Property FechaFinal As DateTime
        Get
            Return _FechaFinal
        End Get
        Set(value As DateTime)
            _FechaFinal = value
        End Set
    End Property

    Property ClaveRama As String
        Get
            Return _ClaveRama
        End Get
        Set(value As String)
            _ClaveRama = value
        End Set
    End Property

    ''' <summary>
    ''' Anticipadas and Periodo are plain strings under lowercase keys that match their names; an
    ''' unset one reads back as Nothing.
    ''' </summary>
    Property Anticipadas As String
        Get
            Return _Anticipadas
        End Get
        Set(value As String)
            _Anticipadas = value
        End Set
    End Property

    Property Periodo As String
        Get
            Return _Periodo
        End Get
        Set(value As String)
            _Periodo = value
        End Set
    End Property

    ''' <summary>
    ''' Idinca is a separate integer from Id with its own key; setting one never changes the other,
    ''' and both default to 0.
    ''' </summary>
    Property Idinca As Int32
        Get
            Return _Idinca
        End Get
        Set(value As Int32)
            _Idinca = value
        End Set
    End Property
End Class
End Namespace
