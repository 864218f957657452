' Holds the header of a settlement capture for one worker: identity and name fields, pay amounts,
' department and position keys, service dates and counts, settlement and cause keys, cheque data
' and comments, with the concept lines in Detalle. Every member is a pass-through property, so
' nothing here derives one value from another or checks consistency, and whatever fills the object
' must supply each value. FieldNames gives every scalar property its own string key, and Detalle,
' being a list, has none.
Namespace EntityObjects
Public Class CLS_CapturasFiniquitosInfo
    Private _Id As Int32
    Private _ClavedeTrabajador As String
    Private _Nombre As String
    Private _ApellidoPaterno As String
    Private _ApellidoMaterno As String
    Private _RFC As String
    Private _Empresa As String
    ''' <summary>
    ''' SalarioDirecto, PercepcionMes and ISPTdeMes are independent Doubles; none is computed from
    ''' the others, and each reads 0 until assigned.
    ''' </summary>
    Private _SalarioDirecto As Double
    Private _PercepcionMes As Double
    Private _ISPTdeMes As Double
    Private _ClaveDepartamento As String
    Private _Departamento As String
    Private _ClavedePuesto As String
    Private _Puesto As String
    ''' <summary>
    ''' FechadeIngreso and FechadeBaja are never compared, so a FechadeBaja before FechadeIngreso is
    ''' accepted, and an unset date reads back as DateTime.MinValue.
    ''' </summary>
    Private _FechadeIngreso As DateTime
    Private _FechadeBaja As DateTime
    ''' <summary>
    ''' Anos, Meses and Dias are stored values, not worked out from the two dates, and changing a
    ''' date leaves them as they were. If the dates are one year and two months apart and nothing
    ''' else is assigned, all three still read 0.
    ''' </summary>
    Private _Anos As Double
    Private _Meses As Double
    Private _Dias As Double
    ''' <summary>
    ''' ClavedeFiniquito with Finiquito, and ClaveCausa with Causa, each hold a key and its text
    ''' side by side; nothing keeps a pair in step, so updating only the key leaves the old text in
    ''' place.
    ''' </summary>
    Private _ClavedeFiniquito As String
    Private _Finiquito As String
    Private _ClaveCausa As String
    Private _Causa As String
    ''' <summary>
    ''' SeConsiderasuNomina is a String, not a Boolean, so any text is accepted and no particular
    ''' values are enforced.
    ''' </summary>
    Private _SeConsiderasuNomina As String
    ''' <summary>
    ''' NumerodeCheque is a Double, so leading zeros cannot be kept and whole numbers above 2^53
    ''' lose precision.
    ''' </summary>
    Private _NumerodeCheque As Double
    Private _FechadeFiniquito As DateTime
    Private _Comentarios As String
    ''' <summary>
    ''' Activo is also a String, and its key is cve-prefixed rather than txt-prefixed like most
    ''' other text fields.
    ''' </summary>
    Private _Activo As String

    ''' <summary>
    ''' _Detalle starts as Nothing, so a list must be assigned before concept rows are added.
    ''' </summary>
    Private _Detalle As List(Of CLS_CapturasFiniquitosDETInfo)

    ''' <summary>
    ''' Each constant has the same name as its property, so the two can be matched by name. All 28
    ''' keys are distinct, and Id alone uses "Num_Doc", as in the other entity classes.
    ''' </summary>
    Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const ClavedeTrabajador As String = "cve333"
        Public Const Nombre As String = "txt548"
        Public Const ApellidoPaterno As String = "txt549"
        Public Const ApellidoMaterno As String = "txt550"
        Public Const RFC As String = "txt551"
        Public Const Empresa As String = "txt552"
        Public Const SalarioDirecto As String = "num324"
        Public Const PercepcionMes As String = "num325"
        Public Const ISPTdeMes As String = "num326"
        Public Const ClaveDepartamento As String = "cve334"
        Public Const Departamento As String = "txt553"
        Public Const ClavedePuesto As String = "cve335"
        Public Const Puesto As String = "txt554"
        Public Const FechadeIngreso As String = "fha555"
        Public Const FechadeBaja As String = "fha556"
        Public Const Anos As String = "num327"
        Public Const Meses As String = "num328"
        Public Const Dias As String = "num329"
        Public Const ClavedeFiniquito As String = "cve336"
        Public Const Finiquito As String = "txt557"
        Public Const ClaveCausa As String = "cve337"
        Public Const Causa As String = "txt558"
        Public Const SeConsiderasuNomina As String = "txt559"
        Public Const NumerodeCheque As String = "num330"
        Public Const FechadeFiniquito As String = "fha560"
        Public Const Comentarios As String = "txt561"
        Public Const Activo As String = "cve346"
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
    ''' ClavedeTrabajador is held as a String, so leading zeros and letters in the key are
    ''' preserved.
    ''' </summary>
    Property ClavedeTrabajador As String
        Get
            Return _ClavedeTrabajador
        End Get
        Set(value As String)
            _ClavedeTrabajador = value
        End Set
    End Property

    Property Nombre As String
        Get
            Return _Nombre
        End Get
        Set(value As String)
            _Nombre = value
        End Set
    End Property

    Property ApellidoPaterno As String
        Get
            Return _ApellidoPaterno
        End Get
        Set(value As String)
            _ApellidoPaterno = value
        End Set
    End Property

    Property ApellidoMaterno As String
        Get
            Return _ApellidoMaterno
        End Get
        Set(value As String)
            _ApellidoMaterno = value
        End Set
    End Property

    Property RFC As String
        Get
            Return _RFC
        End Get
        Set(value As String)
            _RFC = value
        End Set
    End Property

    Property Empresa As String
        Get
            Return _Empresa
        End Get
        Set(value As String)
            _Empresa = value
        End Set
    End Property

    Property SalarioDirecto As Double
        Get
            Return _SalarioDirecto
        End Get
        Set(value As Double)
            _SalarioDirecto = value
        End Set
    End Property

    Property PercepcionMes As Double
        Get
            Return _PercepcionMes
        End Get
        Set(value As Double)
            _PercepcionMes = value
        End Set
    End Property

    Property ISPTdeMes As Double
        Get
            Return _ISPTdeMes
        End Get
        Set(value As Double)
            _ISPTdeMes = value
        End Set
    End Property

    Property ClaveDepartamento As String
        Get
            Return _ClaveDepartamento
        End Get
        Set(value As String)
            _ClaveDepartamento = value
        End Set
    End Property

    Property Departamento As String
        Get
            Return _Departamento
        End Get
        Set(value As String)
            _Departamento = value
        End Set
    End Property

    Property ClavedePuesto As String
        Get
            Return _ClavedePuesto
        End Get
        Set(value As String)
            _ClavedePuesto = value
        End Set
    End Property

    Property Puesto As String
        Get
            Return _Puesto
        End Get
        Set(value As String)
            _Puesto = value
        End Set
    End Property

    ''' <summary>
    ''' The DateTime values pass straight through, so any time-of-day part assigned along with the
    ''' date is kept.
    ''' </summary>
    Property FechadeIngreso As DateTime
        Get
            Return _FechadeIngreso
        End Get
        Set(value As DateTime)
            _FechadeIngreso = value
        End Set
    End Property

    Property FechadeBaja As DateTime
        Get
            Return _FechadeBaja
        End Get
        Set(value As DateTime)
            _FechadeBaja = value
        End Set
    End Property

    Property Anos As Double
        Get
            Return _Anos
        End Get
        Set(value As Double)
            _Anos = value
        End Set
    End Property

    Property Meses As Double
        Get
            Return _Meses
        End Get
        Set(value As Double)
            _Meses = value
        End Set
    End Property

    Property Dias As Double
        Get
            Return _Dias
        End Get
        Set(value As Double)
            _Dias = value
        End Set
    End Property

    Property ClavedeFiniquito As String
        Get
            Return _ClavedeFiniquito
        End Get
        Set(value As String)
            _ClavedeFiniquito = value
        End Set
    End Property

    Property Finiquito As String
        Get
            Return _Finiquito
        End Get
        Set(value As String)
            _Finiquito = value
        End Set
    End Property

    Property ClaveCausa As String
        Get
            Return _ClaveCausa
        End Get
        Set(value As String)
            _ClaveCausa = value
        End Set
    End Property

    Property Causa As String
        Get
            Return _Causa
        End Get
        Set(value As String)
            _Causa = value
        End Set
    End Property

    Property SeConsiderasuNomina As String
        Get
            Return _SeConsiderasuNomina
        End Get
        Set(value As String)
            _SeConsiderasuNomina = value
        End Set
    End Property

    Property NumerodeCheque As Double
        Get
            Return _NumerodeCheque
        End Get
        Set(value As Double)
            _NumerodeCheque = value
        End Set
    End Property

    ''' <summary>
    ''' FechadeFiniquito is separate from FechadeBaja; the two may differ, and neither is set from
    ''' the other.
    ''' </summary>
    Property FechadeFiniquito As DateTime
        Get
            Return _FechadeFiniquito
        End Get
        Set(value As DateTime)
            _FechadeFiniquito = value
        End Set
    End Property

    Property Comentarios As String
        Get
            Return _Comentarios
        End Get
        Set(value As String)
            _Comentarios = value
        End Set
    End Property

    Property Activo As String
        Get
            Return _Activo
        End Get
        Set(value As String)
            _Activo = value
        End Set
    End Property

    ''' <summary>
    ''' The setter keeps the list reference it is given, so later changes to that list object also
    ''' show through this property.
    ''' </summary>
    Property Detalle As List(Of CLS_CapturasFiniquitosDETInfo)
        Get
            Return _Detalle
        End Get
        Set(value As List(Of CLS_CapturasFiniquitosDETInfo))
            _Detalle = value
        End Set
    End Property
End Class
End Namespace
