' Holds one record of payroll data for a document number as plain properties over private fields,
' with no logic beyond get and set. The nested FieldNames class lists the string keys for these
' values, and most constants share their property's name. The properties never read those
' constants, so the pairing holds only through matching names. Unset Strings stay Nothing and the
' two Integers start at 0.
Namespace EntityObjects
Public Class CLS_DatosNominaInfo

    ''' <summary>
    ''' Integer key value. It stays 0 until assigned, so 0 cannot be told apart from "not loaded"
    ''' here.
    ''' </summary>
    Private _Id As Integer
    Private _RFC As String
    Private _PromComisiones As String
    Private _CuentaBancaria As String
    Private _ControlInterno As String
    Private _Extra1 As String
    Private _Extra2 As String
    Private _Extra3 As String
    Private _Descanso1 As String
    Private _Descanso2 As String
    Private _TipoNomina As String
    Private _Turno As String
    Private _TipoPago As String
    Private _DerechosAPTU As String
    Private _CuotaSindical As String
    Private _Banco As String
    Private _NumeroTarjeta As String
    ''' <summary>
    ''' The property is named Clave, but its key is spelled CLABE. Look the key up through
    ''' FieldNames.Clave rather than building it from the property name.
    ''' </summary>
    Private _Clave As String
    ''' <summary>
    ''' Stored as an Integer, unlike the text-coded fields above it. A missing value reads as 0.
    ''' </summary>
    Private _RegimenCont As Integer
    Private _TurnoActual As String

    ''' <summary>
    ''' String constants naming the stored field for each property. Adding a property needs a
    ''' matching constant here.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const RFC As String = "txt123"
        Public Const PromComisiones As String = "txt124"
        Public Const CuentaBancaria As String = "txt125"
        Public Const ControlInterno As String = "txt126"
        Public Const Extra1 As String = "txt127"
        Public Const Extra2 As String = "txt128"
        Public Const Extra3 As String = "txt129"
        Public Const Descanso1 As String = "txt130"
        Public Const Descanso2 As String = "txt131"
        ''' <summary>
        ''' The cve keys, like the txt ones, all back String properties. Codes are kept as text, so
        ''' leading zeros or letters survive.
        ''' </summary>
        Public Const TipoNomina As String = "cve116"
        Public Const Turno As String = "cve117"
        Public Const TipoPago As String = "cve118"
        Public Const DerechosAPTU As String = "cve119"
        Public Const CuotaSindical As String = "cve120"
        ''' <summary>
        ''' The keys from here down are plain words in mixed case rather than the numbered txt/cve
        ''' form. They must be used exactly as written.
        ''' </summary>
        Public Const Banco As String = "banco"
        Public Const NumeroTarjeta As String = "numero_tarjeta"
        Public Const Clave As String = "CLABE"
        Public Const RegimenCont As String = "REGIMEN_CONT"
        Public Const TurnoActual As String = "TURNO_ACTUAL"
        ''' <summary>
        ''' This key has no property or field in the class, so a value under Clave_Esquema is not
        ''' carried by this object.
        ''' </summary>
        Public Const Clave_Esquema As String = "Clave_Esquema"
    End Class

#Region "Propiedades"
    ''' <summary>
    ''' Setters store whatever they receive. No format, length or null check is made on any field.
    ''' </summary>
    Public Property Id() As Integer
        Get
            Return _Id
        End Get

        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property
    ''' <summary>
    ''' RFC is kept as free text. Nothing here checks its length or pattern.
    ''' </summary>
    Public Property RFC() As String
        Get
            Return _RFC
        End Get

        Set(ByVal value As String)
            _RFC = value
        End Set
    End Property
    Public Property PromComisiones() As String
        Get
            Return _PromComisiones
        End Get

        Set(ByVal value As String)
            _PromComisiones = value
        End Set
    End Property
    ''' <summary>
    ''' CuentaBancaria, Banco, NumeroTarjeta and Clave are independent fields. Setting one never
    ''' fills or clears another.
    ''' </summary>
    Public Property CuentaBancaria() As String
        Get
            Return _CuentaBancaria
        End Get

        Set(ByVal value As String)
            _CuentaBancaria = value
        End Set
    End Property
    Public Property ControlInterno() As String
        Get
            Return _ControlInterno
        End Get

        Set(ByVal value As String)
            _ControlInterno = value
        End Set
    End Property
    Public Property Extra1() As String
        Get
            Return _Extra1
        End Get

        Set(ByVal value As String)
            _Extra1 = value
        End Set
    End Property
    Public Property Extra2() As String
        Get
            Return _Extra2
        End Get

        Set(ByVal value As String)
            _Extra2 = value
        End Set
    End Property
    Public Property Extra3() As String
        Get
            Return _Extra3
        End Get

        Set(ByVal value As String)
            _Extra3 = value
        End Set
    End Property
    Public Property Descanso1() As String
        Get
            Return _Descanso1
        End Get

        Set(ByVal value As String)
            _Descanso1 = value
        End Set
    End Property
    Public Property Descanso2() As String
        Get
            Return _Descanso2
        End Get

        Set(ByVal value As String)
            _Descanso2 = value
        End Set
    End Property
    Public Property TipoNomina() As String
        Get
            Return _TipoNomina
        End Get

        Set(ByVal value As String)
            _TipoNomina = value
        End Set
    End Property
    Public Property Turno() As String
        Get
            Return _Turno
        End Get

        Set(ByVal value As String)
            _Turno = value
        End Set
    End Property
    Public Property TipoPago() As String
        Get
            Return _TipoPago
        End Get

        Set(ByVal value As String)
            _TipoPago = value
        End Set
    End Property
    Public Property DerechosAPTU() As String
        Get
            Return _DerechosAPTU
        End Get

        Set(ByVal value As String)
            _DerechosAPTU = value
        End Set
    End Property
    Public Property CuotaSindical() As String
        Get
            Return _CuotaSindical
        End Get

        Set(ByVal value As String)
            _CuotaSindical = value
        End Set
    End Property
    Public Property Banco() As String
        Get
            Return _Banco
        End Get

        Set(ByVal value As String)
            _Banco = value
        End Set
    End Property
    Public Property NumeroTarjeta() As String
        Get
            Return _NumeroTarjeta
        End Get

        Set(ByVal value As String)
            _NumeroTarjeta = value
        End Set
    End Property
    Public Property Clave() As String
        Get
            Return _Clave
        End Get

        Set(ByVal value As String)
            _Clave = value
        End Set
    End Property
    ''' <summary>
    ''' Integer property. Any conversion to or from a text code happens outside this class.
    ''' </summary>
    Public Property RegimenCont() As Integer
        Get
            Return _RegimenCont
        End Get

        Set(ByVal value As Integer)
            _RegimenCont = value
        End Set
    End Property
    ''' <summary>
    ''' Separate from Turno, with its own key TURNO_ACTUAL. The two are never synchronised here, so
    ''' they can hold different values.
    ''' </summary>
    Public Property TurnoActual() As String
        Get
            Return _TurnoActual
        End Get

        Set(ByVal value As String)
            _TurnoActual = value
        End Set
    End Property
#End Region

End Class
End Namespace
