' Holds one record of personal and address data for a document number as plain properties over
' private fields, with no logic beyond get and set. The nested FieldNames class lists the string
' key for each value under the property's own name. The properties never read those keys, so the
' pairing holds only through matching names. The explicit constructor does nothing, so every field
' starts at its type default: Nothing for Strings, 0 for CP and EstadoNivel, and Date.MinValue for
' FechaNacimiento.
Namespace EntityObjects
Public Class CLS_DatosRecHumanosInfo
    ''' <summary>
    ''' Empty constructor. It only makes the parameterless constructor explicit and leaves every
    ''' field at its default.
    ''' </summary>
    Public Sub New()
    End Sub

    Private _Id As Integer
    Private _Calle As String
    Private _Numero As String
    Private _Colonia As String
    Private _MunicipiooDel As String
    Private _Estado As String
    Private _Telefono1 As String
    Private _Telefono2 As String
    Private _Telefono3 As String
    ''' <summary>
    ''' Direccion is a field of its own, not built from Calle, Numero, Colonia and the rest.
    ''' Changing a part leaves it untouched, and the reverse holds too.
    ''' </summary>
    Private _Direccion As String
    Private _Sexo As String
    Private _EstadoCivil As String
    Private _Escolaridad As String
    ''' <summary>
    ''' Not Nullable, so an unknown birth date reads as Date.MinValue.
    ''' </summary>
    Private _FechaNacimiento As Date
    Private _LugarNacimiento As String
    Private _NombrePadre As String
    Private _NombreMadre As String
    Private _Nota As String
    ''' <summary>
    ''' CP is kept as a Double, so any leading zeros in the source text are not kept in this value.
    ''' </summary>
    Private _CP As Double
    Private _Nacionalidad As String
    Private _EntidadFederativa As String
    Private _Carrera As String
    Private _Localidad As String
    Private _ClaveInstituto As String
    ''' <summary>
    ''' Integer, defaulting to 0 when never set.
    ''' </summary>
    Private _EstadoNivel As Integer

    ''' <summary>
    ''' Constants giving the stored key for each property. Adding a property needs a matching
    ''' constant here.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Calle As String = "txt134"
        Public Const Numero As String = "txt135"
        Public Const Colonia As String = "txt136"
        Public Const MunicipiooDel As String = "txt137"
        Public Const Estado As String = "txt138"
        Public Const Telefono1 As String = "txt139"
        Public Const Telefono2 As String = "txt140"
        Public Const Telefono3 As String = "txt141"
        ''' <summary>
        ''' Direccion has its own key, txt142, apart from the keys of the address parts above it.
        ''' </summary>
        Public Const Direccion As String = "txt142"
        Public Const Sexo As String = "txt143"
        Public Const EstadoCivil As String = "txt144"
        Public Const Escolaridad As String = "txt145"
        ''' <summary>
        ''' As elsewhere in these classes, the fha key backs a Date, num81 backs a Double, and the
        ''' txt and cve keys back Strings.
        ''' </summary>
        Public Const FechaNacimiento As String = "fha146"
        Public Const LugarNacimiento As String = "txt147"
        Public Const NombrePadre As String = "txt148"
        Public Const NombreMadre As String = "txt149"
        Public Const Nota As String = "txt152"
        Public Const CP As String = "num81"
        Public Const Nacionalidad As String = "txt488"
        Public Const EntidadFederativa As String = "cve271"
        Public Const Carrera As String = "txt586"
        ''' <summary>
        ''' The last three keys are lowercase words rather than numbered codes and must be used
        ''' exactly as spelled.
        ''' </summary>
        Public Const Localidad As String = "localidad"
        Public Const ClaveInstituto As String = "cve_instituto"
        Public Const EstadoNivel As String = "estadonivel"
    End Class

#Region "Propiedades"
    ''' <summary>
    ''' Every setter stores its value unchanged, with no trimming or validation, so callers must
    ''' pass clean values.
    ''' </summary>
    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal Value As Integer)
            _Id = Value
        End Set
    End Property
    Public Property Calle() As String
        Get
            Return _Calle
        End Get
        Set(ByVal Value As String)
            _Calle = Value
        End Set
    End Property
    Public Property Numero() As String
        Get
            Return _Numero
        End Get
        Set(ByVal Value As String)
            _Numero = Value
        End Set
    End Property
    Public Property Colonia() As String
        Get
            Return _Colonia
        End Get
        Set(ByVal Value As String)
            _Colonia = Value
        End Set
    End Property
    ''' <summary>
    ''' The property name is spelled MunicipiooDel and matches its field and constant. Renaming it
    ''' means changing all three together.
    ''' </summary>
    Public Property MunicipiooDel() As String
        Get
            Return _MunicipiooDel
        End Get
        Set(ByVal Value As String)
            _MunicipiooDel = Value
        End Set
    End Property
    Public Property Estado() As String
        Get
            Return _Estado
        End Get
        Set(ByVal Value As String)
            _Estado = Value
        End Set
    End Property
    ''' <summary>
    ''' The three telephone slots are independent. Nothing shifts values between them or checks
    ''' their format.
    ''' </summary>
    Public Property Telefono1() As String
        Get
            Return _Telefono1
        End Get
        Set(ByVal Value As String)
            _Telefono1 = Value
        End Set
    End Property
    Public Property Telefono2() As String
        Get
            Return _Telefono2
        End Get
        Set(ByVal Value As String)
            _Telefono2 = Value
        End Set
    End Property
    Public Property Telefono3() As String
        Get
            Return _Telefono3
        End Get
        Set(ByVal Value As String)
            _Telefono3 = Value
        End Set
    End Property
    Public Property Direccion() As String
        Get
            Return _Direccion
        End Get
        Set(ByVal Value As String)
            _Direccion = Value
        End Set
    End Property
    Public Property Sexo() As String
        Get
            Return _Sexo
        End Get
        Set(ByVal Value As String)
            _Sexo = Value
        End Set
    End Property
    Public Property EstadoCivil() As String
        Get
            Return _EstadoCivil
        End Get
        Set(ByVal Value As String)
            _EstadoCivil = Value
        End Set
    End Property
    Public Property Escolaridad() As String
        Get
            Return _Escolaridad
        End Get
        Set(ByVal Value As String)
            _Escolaridad = Value
        End Set
    End Property
    ''' <summary>
    ''' The setter accepts any Date, including future dates or Date.MinValue.
    ''' </summary>
    Public Property FechaNacimiento() As Date
        Get
            Return _FechaNacimiento
        End Get
        Set(ByVal Value As Date)
            _FechaNacimiento = Value
        End Set
    End Property
    Public Property LugarNacimiento() As String
        Get
            Return _LugarNacimiento
        End Get
        Set(ByVal Value As String)
            _LugarNacimiento = Value
        End Set
    End Property
    Public Property NombrePadre() As String
        Get
            Return _NombrePadre
        End Get
        Set(ByVal Value As String)
            _NombrePadre = Value
        End Set
    End Property
    Public Property NombreMadre() As String
        Get
            Return _NombreMadre
        End Get
        Set(ByVal Value As String)
            _NombreMadre = Value
        End Set
    End Property
    Public Property Nota() As String
        Get
            Return _Nota
        End Get
        Set(ByVal Value As String)
            _Nota = Value
        End Set
    End Property
    ''' <summary>
    ''' Reading CP back gives a number. Formatting it as a fixed-width code, for example restoring
    ''' leading zeros, is left to the caller.
    ''' </summary>
    Public Property CP() As Double
        Get
            Return _CP
        End Get
        Set(ByVal Value As Double)
            _CP = Value
        End Set
    End Property
    Public Property Nacionalidad() As String
        Get
            Return _Nacionalidad
        End Get
        Set(ByVal Value As String)
            _Nacionalidad = Value
        End Set
    End Property
    ''' <summary>
    ''' Held as text under a cve key, so the code is stored exactly as supplied.
    ''' </summary>
    Public Property EntidadFederativa() As String
        Get
            Return _EntidadFederativa
        End Get
        Set(ByVal Value As String)
            _EntidadFederativa = Value
        End Set
    End Property
    Public Property Carrera() As String
        Get
            Return _Carrera
        End Get
        Set(ByVal Value As String)
            _Carrera = Value
        End Set
    End Property
    Public Property Localidad() As String
        Get
            Return _Localidad
        End Get
        Set(ByVal Value As String)
            _Localidad = Value
        End Set
    End Property
    Public Property ClaveInstituto() As String
        Get
            Return _ClaveInstituto
        End Get
        Set(ByVal Value As String)
            _ClaveInstituto = Value
        End Set
    End Property
    ''' <summary>
    ''' Plain Integer, 0 when never set. This class gives no meaning to its values.
    ''' </summary>
    Public Property EstadoNivel() As Integer
        Get
            Return _EstadoNivel
        End Get
        Set(ByVal Value As Integer)
            _EstadoNivel = Value
        End Set
    End Property
#End Region

End Class
End Namespace
