' Holds one record of extra data for a document number as plain properties, each a private field
' with a getter and a setter that does no checking. The nested FieldNames class gives the string
' key for each value, and each constant shares its name with the property it labels, with one
' exception noted below. The properties never read those constants, so matching names are the only
' link between a key and its value. Fields that are never set keep their type defaults: Strings
' stay Nothing, Doubles and Integers 0, and Dates Date.MinValue.
Namespace EntityObjects
''' <summary>
''' No constructor is declared, so Visual Basic supplies a parameterless one and every field starts
''' at its default.
''' </summary>
Public Class CLS_DatosExtrasInfo
    Private _Id As Integer
    ''' <summary>
    ''' Date fields are not Nullable, so a date that was never set reads as Date.MinValue. Callers
    ''' must treat that as "no date" themselves.
    ''' </summary>
    Private _TarjetaSalud As Date
    Private _Induccion As String
    Private _Locker As String
    Private _Referencia As String
    Private _CalcularNomina As String
    Private _VencimientoFM3 As Date
    Private _LlamarAccidente As String
    Private _TelefonoAccidente As String
    ''' <summary>
    ''' These fields are named after their own keys (txt538 and so on). Renaming one means also
    ''' renaming the FieldNames constant and the property so the three still match.
    ''' </summary>
    Private _txt538 As String
    Private _txt588 As String
    Private _txt590 As String
    Private _txt592 As String
    Private _txt594 As String
    Private _txt596 As String
    Private _num341 As Double
    Private _num342 As Double
    Private _num343 As Double
    Private _num344 As Double
    Private _fha598 As Date
    Private _num346 As Double
#Region " Permisos no reportados "
    ''' <summary>
    ''' Integer starting at 0. The class gives no meaning to any other value; it only stores what it
    ''' is given.
    ''' </summary>
    Private _OmiteCalculo As Integer
#End Region
    Private _VigTarjeta As Integer
    Private _CorreoElectronico As String
    ''' <summary>
    ''' Holds constants only and no instances. Adding a property to the outer class needs a constant
    ''' here with the same name, or the value has no key.
    ''' </summary>
    Public Class FieldNames
        ''' <summary>
        ''' The same key, Num_Doc, labels Id in the other classes of this folder, so it is the value
        ''' records can share.
        ''' </summary>
        Public Const Id As String = "Num_Doc"
        ''' <summary>
        ''' Throughout this class the key prefixes follow the property types: fha keys back Date
        ''' properties, num keys Double, and txt and cve keys String. Keep that pairing when adding
        ''' a field so the stored type and the property type agree.
        ''' </summary>
        Public Const TarjetaSalud As String = "fha153"
        Public Const Induccion As String = "txt155"
        Public Const Locker As String = "txt156"
        Public Const Referencia As String = "txt157"
        Public Const CalcularNomina As String = "cve121"
        Public Const VencimientoFM3 As String = "fha535"
        Public Const LlamarAccidente As String = "txt536"
        Public Const TelefonoAccidente As String = "txt537"
        Public Const txt538 As String = "txt538"
        Public Const txt588 As String = "txt588"
        Public Const txt590 As String = "txt590"
        Public Const txt592 As String = "txt592"
        Public Const txt594 As String = "txt594"
        Public Const txt596 As String = "txt596"
        Public Const num341 As String = "num341"
        Public Const num342 As String = "num342"
        Public Const num343 As String = "num343"
        Public Const num344 As String = "num344"
        ''' <summary>
        ''' Unlike every other constant here, this one has no property or field of the same name. A
        ''' value under num345 therefore has nowhere to be held in this object.
        ''' </summary>
        Public Const PorcentajeBeneficiario4 As String = "num345"
        Public Const fha598 As String = "fha598"
        Public Const num346 As String = "num346"
#Region "Permisos No reportados"
        ''' <summary>
        ''' This key and the two after it are words, not the prefix-plus-number form of the keys
        ''' above. They must be used exactly as spelled.
        ''' </summary>
        Public Const OmiteCalculo As String = "OMITE_CALCULO"
#End Region
        Public Const VigTarjeta As String = "vig_tarjeta"
        Public Const CorreoElectronico As String = "correo_electronico"
    End Class

#Region " Propiedades "
    ''' <summary>
    ''' Every setter stores the value exactly as given, with no trimming, range check or change
    ''' notice. Any validation must happen before assignment.
    ''' </summary>
    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property
    Public Property TarjetaSalud() As Date
        Get
            Return _TarjetaSalud
        End Get
        Set(ByVal value As Date)
            _TarjetaSalud = value
        End Set
    End Property
    Public Property Induccion() As String
        Get
            Return _Induccion
        End Get
        Set(ByVal value As String)
            _Induccion = value
        End Set
    End Property
    Public Property Locker() As String
        Get
            Return _Locker
        End Get
        Set(ByVal value As String)
            _Locker = value
        End Set
    End Property
    Public Property Referencia() As String
        Get
            Return _Referencia
        End Get
        Set(ByVal value As String)
            _Referencia = value
        End Set
    End Property
    ''' <summary>
    ''' Despite the name, this is text under a cve key, not a Boolean. Code that tests it must
    ''' compare the string itself.
    ''' </summary>
    Public Property CalcularNomina() As String
        Get
            Return _CalcularNomina
        End Get
        Set(ByVal value As String)
            _CalcularNomina = value
        End Set
    End Property
    Public Property VencimientoFM3() As Date
        Get
            Return _VencimientoFM3
        End Get
        Set(ByVal value As Date)
            _VencimientoFM3 = value
        End Set
    End Property
    Public Property LlamarAccidente() As String
        Get
            Return _LlamarAccidente
        End Get
        Set(ByVal value As String)
            _LlamarAccidente = value
        End Set
    End Property
    Public Property TelefonoAccidente() As String
        Get
            Return _TelefonoAccidente
        End Get
        Set(ByVal value As String)
            _TelefonoAccidente = value
        End Set
    End Property
    Public Property txt538() As String
        Get
            Return _txt538
        End Get
        Set(ByVal value As String)
            _txt538 = value
        End Set
    End Property
    Public Property txt588() As String
        Get
            Return _txt588
        End Get
        Set(ByVal value As String)
            _txt588 = value
        End Set
    End Property
    Public Property txt590() As String
        Get
            Return _txt590
        End Get
        Set(ByVal value As String)
            _txt590 = value
        End Set
    End Property
    Public Property txt592() As String
        Get
            Return _txt592
        End Get
        Set(ByVal value As String)
            _txt592 = value
        End Set
    End Property
    Public Property txt594() As String
        Get
            Return _txt594
        End Get
        Set(ByVal value As String)
            _txt594 = value
        End Set
    End Property
    Public Property txt596() As String
        Get
            Return _txt596
        End Get
        Set(ByVal value As String)
            _txt596 = value
        End Set
    End Property
    Public Property num341() As Double
        Get
            Return _num341
        End Get
        Set(ByVal value As Double)
            _num341 = value
        End Set
    End Property
    Public Property num342() As Double
        Get
            Return _num342
        End Get
        Set(ByVal value As Double)
            _num342 = value
        End Set
    End Property
    Public Property num343() As Double
        Get
            Return _num343
        End Get
        Set(ByVal value As Double)
            _num343 = value
        End Set
    End Property
    Public Property num344() As Double
        Get
            Return _num344
        End Get
        Set(ByVal value As Double)
            _num344 = value
        End Set
    End Property
    ''' <summary>
    ''' Same default rule as the other Dates: an unset fha598 reads as Date.MinValue.
    ''' </summary>
    Public Property fha598() As Date
        Get
            Return _fha598
        End Get
        Set(ByVal value As Date)
            _fha598 = value
        End Set
    End Property
    Public Property num346() As Double
        Get
            Return _num346
        End Get
        Set(ByVal value As Double)
            _num346 = value
        End Set
    End Property
#Region " Permisos no reportados "
    ''' <summary>
    ''' Plain Integer property. The region only groups it; it adds no behaviour.
    ''' </summary>
    Public Property OmiteCalculo() As Integer
        Get
            Return _OmiteCalculo
        End Get
        Set(ByVal value As Integer)
            _OmiteCalculo = value
        End Set
    End Property

#End Region
    ''' <summary>
    ''' Stored as an Integer under the key vig_tarjeta, separate from the Date in TarjetaSalud.
    ''' Setting one does not change the other.
    ''' </summary>
    Public Property VigTarjeta() As Integer
        Get
            Return _VigTarjeta
        End Get
        Set(ByVal value As Integer)
            _VigTarjeta = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the text as given. The class does not check that it is a well-formed address.
    ''' </summary>
    Public Property CorreoElectronico() As String
        Get
            Return _CorreoElectronico
        End Get
        Set(ByVal value As String)
            _CorreoElectronico = value
        End Set
    End Property
#End Region
End Class
End Namespace
