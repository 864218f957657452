' Holds plain catalog record classes split between the Zalbeno.EntityObjects and
' ESPIRIT.EntityObjects namespaces. Each class stores its values in private fields exposed through
' read/write properties. Setters keep whatever they are given, and getters hand it back unchanged.
' Every class nests a FieldNames class whose constants share the property identifiers and give
' each property a fixed external string name, so code can pair a property with that name without
' retyping the string. Namespace blocks with the same name merge into one namespace, so moving a
' class between the two blocks changes its full name for every caller. There is no shared state
' and no required call order; fields start at the language defaults, 0 for numbers and Nothing for
' strings.
Imports System.Data.SqlClient
Imports ConsoftLogic
Imports ConsoftCore
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors
Imports LORVAVEX.ESPIRIT.EntityObjects
Imports LORVAVEX.ESPIRIT
Imports Procnasa

Namespace Zalbeno.EntityObjects

    ''' <summary>
    ''' Record with an integer Id and two strings. Nothing ties Clave to Descripcion, so any pair is
    ''' accepted, including Nothing for either.
    ''' </summary>
    Public Class CLS_ClasificacionIncapacidadInfo
        Private _Id As Integer
        ''' <summary>
        ''' The setter stores the value without checks, so zero and negative Ids are kept as given.
        ''' Zero is also what a new instance reports before any assignment, so 0 cannot tell an
        ''' unset Id from an assigned one.
        ''' </summary>
        Public Property Id() As Integer
            Get
                Return _Id
            End Get
            Set(ByVal Value As Integer)
                _Id = Value
            End Set
        End Property

        Private _Descripcion As String
        Public Property Descripcion() As String
            Get
                Return _Descripcion
            End Get
            Set(ByVal Value As String)
                _Descripcion = Value
            End Set
        End Property
        Private _Clave As String
        Public Property Clave() As String
            Get
                Return _Clave
            End Get
            Set(ByVal Value As String)
                _Clave = Value
            End Set
        End Property

        ''' <summary>
        ''' Each constant mirrors a property of the outer class by identifier. Id uses the
        ''' mixed-case "Num_Doc" here, while some sibling classes use "num_doc"; a case-sensitive
        ''' comparison treats those two strings as different.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Descripcion As String = "txt203"
            Public Const Clave As String = "cve152"
        End Class
    End Class
End Namespace
Namespace ESPIRIT.EntityObjects
    ''' <summary>
    ''' Carries an extra Origen string beside Clave. All four members are set and read
    ''' independently, with no check between them.
    ''' </summary>
    Public Class CLS_CausaAccidenteInfo
        Private _Id As Integer
        Private _Descripcion As String
        Private _Clave As String
        Private _Origen As String
        Public Property Id() As Integer
            Get
                Return _Id
            End Get
            Set(ByVal Value As Integer)
                _Id = Value
            End Set
        End Property
        Public Property Descripcion() As String
            Get
                Return _Descripcion
            End Get
            Set(ByVal Value As String)
                _Descripcion = Value
            End Set
        End Property
        Public Property Clave() As String
            Get
                Return _Clave
            End Get
            Set(ByVal Value As String)
                _Clave = Value
            End Set
        End Property
        Public Property Origen() As String
            Get
                Return _Origen
            End Get
            Set(ByVal Value As String)
                _Origen = Value
            End Set
        End Property
        ''' <summary>
        ''' Id maps to the lower-case "num_doc" in this class. Code matching names case-sensitively
        ''' should use this constant rather than retyping the string from another class.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "num_doc"
            Public Const Descripcion As String = "txt21"
            Public Const Clave As String = "cve30"
            Public Const Origen As String = "cve31"
        End Class
    End Class
End Namespace
Namespace Zalbeno.EntityObjects
    ''' <summary>
    ''' Has the same members as the contract classification record, with different FieldNames
    ''' strings. It sits in Zalbeno.EntityObjects, which merges with the earlier block of that name.
    ''' </summary>
    Public Class CLS_CausaAusentismoInfo
        Private _Id As Integer
        Private _Clave As String
        Private _Descripcion As String
        Public Property Id() As Integer
            Get
                Return _Id
            End Get
            Set(ByVal Value As Integer)
                _Id = Value
            End Set
        End Property
        Public Property Clave() As String
            Get
                Return _Clave
            End Get
            Set(ByVal Value As String)
                _Clave = Value
            End Set
        End Property
        Public Property Descripcion() As String
            Get
                Return _Descripcion
            End Get
            Set(ByVal Value As String)
                _Descripcion = Value
            End Set
        End Property
        ''' <summary>
        ''' The three constants follow the property set one to one. Adding a property without a
        ''' matching constant leaves that property with no external name here.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Clave As String = "cve186"
            Public Const Descripcion As String = "txt341"
        End Class

    End Class
End Namespace
Namespace Zalbeno.EntityObjects
    ''' <summary>
    ''' All four settings are strings rather than flags or amounts. Any reading of their contents,
    ''' such as turning text into a yes/no value, happens in the code that consumes the record.
    ''' </summary>
    Public Class CLS_ConfCajaYFondoAhorroInfo
        Private _Id As Integer
        Private _CajadeAhorro As String
        Private _FondodeAhorro As String
        Private _PrestamosdeCaja As String
        Private _PrestamosdeFondo As String
        Public Property Id() As Integer
            Get
                Return _Id
            End Get
            Set(ByVal Value As Integer)
                _Id = Value
            End Set
        End Property
        Public Property CajadeAhorro() As String
            Get
                Return _CajadeAhorro
            End Get
            Set(ByVal Value As String)
                _CajadeAhorro = Value
            End Set
        End Property
        Public Property FondodeAhorro() As String
            Get
                Return _FondodeAhorro
            End Get
            Set(ByVal Value As String)
                _FondodeAhorro = Value
            End Set
        End Property
        Public Property PrestamosdeCaja() As String
            Get
                Return _PrestamosdeCaja
            End Get
            Set(ByVal Value As String)
                _PrestamosdeCaja = Value
            End Set
        End Property
        Public Property PrestamosdeFondo() As String
            Get
                Return _PrestamosdeFondo
            End Get
            Set(ByVal Value As String)
                _PrestamosdeFondo = Value
            End Set
        End Property

        ''' <summary>
        ''' Constants txt225 through txt228 follow the property order one to one. When adding a
        ''' setting, add both the property and a constant with the same identifier so the pairing
        ''' stays complete.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const CajadeAhorro As String = "txt225"
            Public Const FondodeAhorro As String = "txt226"
            Public Const PrestamosdeCaja As String = "txt227"
            Public Const PrestamosdeFondo As String = "txt228"
        End Class
    End Class
End Namespace
Namespace ESPIRIT.EntityObjects
    ''' <summary>
    ''' Contract classification record whose property set matches the absence cause record. Only the
    ''' FieldNames strings differ.
    ''' </summary>
    Public Class CLS_ClasifContratosInfo
        Private _Id As Integer
        Public Property Id() As Integer
            Get
                Return _Id
            End Get
            Set(ByVal Value As Integer)
                _Id = Value
            End Set
        End Property

        Private _Clave As String
        Public Property Clave() As String
            Get
                Return _Clave
            End Get
            Set(ByVal Value As String)
                _Clave = Value
            End Set
        End Property

        Private _Descripcion As String
        Public Property Descripcion() As String
            Get
                Return _Descripcion
            End Get
            Set(ByVal Value As String)
                _Descripcion = Value
            End Set
        End Property
        ''' <summary>
        ''' Id again uses the mixed-case "Num_Doc". Clave and Descripcion map to coded names unique
        ''' to this class.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Clave As String = "cve203"
            Public Const Descripcion As String = "txt380"
        End Class
    End Class
End Namespace
Namespace ESPIRIT.EntityObjects
    ''' <summary>
    ''' Carries three separate key strings plus a description. The record does not relate the keys,
    ''' so a ClaveBaja can be stored with any ClaveClasificacion or ClaveEmpresa.
    ''' </summary>
    Public Class CLS_ClasificacionBajaInfo
        Private _Id As Integer
        Private _Descripcion As String
        Private _ClaveClasificacion As String
        Private _ClaveBaja As String
        Private _ClaveEmpresa As String
        Public Property Id() As Integer
            Get
                Return _Id
            End Get
            Set(ByVal Value As Integer)
                _Id = Value
            End Set
        End Property
        Public Property Descripcion() As String
            Get
                Return _Descripcion
            End Get
            Set(ByVal Value As String)
                _Descripcion = Value
            End Set
        End Property
        Public Property ClaveClasificacion() As String
            Get
                Return _ClaveClasificacion
            End Get
            Set(ByVal Value As String)
                _ClaveClasificacion = Value
            End Set
        End Property
        Public Property ClaveBaja() As String
            Get
                Return _ClaveBaja
            End Get
            Set(ByVal Value As String)
                _ClaveBaja = Value
            End Set
        End Property
        Public Property ClaveEmpresa() As String
            Get
                Return _ClaveEmpresa
            End Get
            Set(ByVal Value As String)
                _ClaveEmpresa = Value
            End Set
        End Property
        ''' <summary>
        ''' ClaveEmpresa's string "cve_empresa" is the same string used for CveEmpresa in the
        ''' position-change cause record. The pairing therefore goes by the constant value, not by
        ''' the property identifier.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Descripcion As String = "txt169"
            Public Const ClaveClasificacion As String = "cve133"
            Public Const ClaveBaja As String = "cve351"
            Public Const ClaveEmpresa As String = "cve_empresa"
        End Class
    End Class
End Namespace
Namespace ESPIRIT.EntityObjects
    ''' <summary>
    ''' Separation cause record with one key and one description. Both strings may be Nothing until
    ''' assigned.
    ''' </summary>
    Public Class CLS_CausasSeparacionInfo
        Private _Id As Integer
        Private _ClavedeSeparacion As String
        Private _Descripcion As String
        Public Property Id() As Integer
            Get
                Return _Id
            End Get
            Set(ByVal Value As Integer)
                _Id = Value
            End Set
        End Property
        Public Property ClavedeSeparacion() As String
            Get
                Return _ClavedeSeparacion
            End Get
            Set(ByVal Value As String)
                _ClavedeSeparacion = Value
            End Set
        End Property
        Public Property Descripcion() As String
            Get
                Return _Descripcion
            End Get
            Set(ByVal Value As String)
                _Descripcion = Value
            End Set
        End Property
        ''' <summary>
        ''' Only Id shares its string with other classes. The other two constants are coded names
        ''' used by this class alone.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const ClavedeSeparacion As String = "cve332"
            Public Const Descripcion As String = "txt547"
        End Class
    End Class
End Namespace
Namespace Zalbeno.EntityObjects
    ''' <summary>
    ''' Cause record whose CveEmpresa property has a different identifier from
    ''' ClasificacionBaja.ClaveEmpresa. Both properties map to the same external name through
    ''' FieldNames.
    ''' </summary>
    Public Class CLS_CausaCambioPuestoInfo
        Private _Id As Integer
        Private _Descripcion As String
        Private _Clave As String
        Private _CveEmpresa As String
        Public Property Id() As Integer
            Get
                Return _Id
            End Get
            Set(ByVal Value As Integer)
                _Id = Value
            End Set
        End Property
        Public Property Descripcion() As String
            Get
                Return _Descripcion
            End Get
            Set(ByVal Value As String)
                _Descripcion = Value
            End Set
        End Property
        Public Property Clave() As String
            Get
                Return _Clave
            End Get
            Set(ByVal Value As String)
                _Clave = Value
            End Set
        End Property
        Public Property CveEmpresa() As String
            Get
                Return _CveEmpresa
            End Get
            Set(ByVal Value As String)
                _CveEmpresa = Value
            End Set
        End Property
        ''' <summary>
        ''' As in the other records, the constant identifiers must stay equal to the property
        ''' identifiers. Renaming only one side breaks any lookup that pairs them by name.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Descripcion As String = "txt229"
            Public Const Clave As String = "cve154"
            Public Const CveEmpresa As String = "cve_empresa"
        End Class
    End Class
End Namespace
Namespace ESPIRIT.EntityObjects
    ''' <summary>
    ''' Cost centre record that mixes Integer members (Id, refunica) with string members. refunica
    ''' starts at 0 and stays 0 unless set, so 0 cannot tell an unset value from an assigned zero.
    ''' </summary>
    Public Class CLS_CentroCostosInfo
        Private _Id As Integer
        Public Property Id() As Integer
            Get
                Return _Id
            End Get
            Set(ByVal Value As Integer)
                _Id = Value
            End Set
        End Property
        Private _Descripcion As String
        Public Property Descripcion() As String
            Get
                Return _Descripcion
            End Get
            Set(ByVal Value As String)
                _Descripcion = Value
            End Set
        End Property

        Private _Clave As String
        Public Property Clave() As String
            Get
                Return _Clave
            End Get
            Set(ByVal Value As String)
                _Clave = Value
            End Set
        End Property

        Private _Cuenta As String
        Public Property Cuenta() As String
            Get
                Return _Cuenta
            End Get
            Set(ByVal Value As String)
                _Cuenta = Value
            End Set
        End Property

        ''' <summary>
        ''' The lower-case identifier is used as it stands. Its FieldNames constant has exactly the
        ''' same spelling as both identifier and value.
        ''' </summary>
        Private _clave_empresa As String
        Public Property clave_empresa() As String
            Get
                Return _clave_empresa
            End Get
            Set(ByVal Value As String)
                _clave_empresa = Value
            End Set
        End Property

        Private _refunica As Integer
        Public Property refunica() As Integer
            Get
                Return _refunica
            End Get
            Set(ByVal Value As Integer)
                _refunica = Value
            End Set
        End Property

        Private _CVE_FIDEICOMISO As String
        Public Property CVE_FIDEICOMISO() As String
            Get
                Return _CVE_FIDEICOMISO
            End Get
            Set(ByVal Value As String)
                _CVE_FIDEICOMISO = Value
            End Set
        End Property


        ''' <summary>
        ''' The last three constants repeat their property identifier as their string. Id,
        ''' Descripcion, Clave and Cuenta map to lower-case "num_doc" and coded names instead.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "num_doc"
            Public Const Descripcion As String = "txt1"
            Public Const Clave As String = "cve1"
            Public Const Cuenta As String = "cve2"
            Public Const clave_empresa As String = "clave_empresa"
            Public Const refunica As String = "refunica"
            Public Const CVE_FIDEICOMISO As String = "CVE_FIDEICOMISO"
        End Class
    End Class
End Namespace
Namespace ESPIRIT.EntityObjects
    ''' <summary>
    ''' Smallest record in the file: an Id plus one string. FieldNames gives that string's external
    ''' key.
    ''' </summary>
    Public Class CLS_ClaseInfo
        Private _Id As Integer
        Private _Clase As String
        Public Property Id() As Integer
            Get
                Return _Id
            End Get
            Set(ByVal Value As Integer)
                _Id = Value
            End Set
        End Property
        Public Property Clase() As String
            Get
                Return _Clase
            End Get
            Set(ByVal Value As String)
                _Clase = Value
            End Set
        End Property
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Clase As String = "cve182"
        End Class
    End Class
End Namespace
Namespace ESPIRIT.EntityObjects
    ''' <summary>
    ''' Orden and TipoCalculo are Double, so both 2 and 2.5 fit; any whole-number expectation must
    ''' be enforced by callers. The six amounts from Cap1 to Gravado are stored independently.
    ''' Setting Cap1 = 10 and Cap2 = 5 leaves Total at 0 until it is assigned, because nothing here
    ''' computes it.
    ''' </summary>
    Public Class CLS_ConceptosCalculoInfo
        Private _Id As Integer
        Private _Clave As String
        Private _Descripcion As String
        Private _Orden As Double
        Private _TipoCalculo As Double
        ''' <summary>
        ''' This is the only numeric member besides Id that is Integer. Assigning it a Double value
        ''' such as 2.5 would be rounded by Visual Basic's conversion, not kept exactly.
        ''' </summary>
        Private _IdProcedimiento As Integer
        Private _Cap1 As Double
        Private _Cap2 As Double
        Private _Cap3 As Double
        Private _Total As Double
        Private _Exento As Double
        Private _Gravado As Double
        Public Property Id() As Integer
            Get
                Return _Id
            End Get
            Set(ByVal Value As Integer)
                _Id = Value
            End Set
        End Property
        Public Property Clave() As String
            Get
                Return _Clave
            End Get
            Set(ByVal Value As String)
                _Clave = Value
            End Set
        End Property
        Public Property Descripcion() As String
            Get
                Return _Descripcion
            End Get
            Set(ByVal Value As String)
                _Descripcion = Value
            End Set
        End Property
        Public Property Orden() As Double
            Get
                Return _Orden
            End Get
            Set(ByVal Value As Double)
                _Orden = Value
            End Set
        End Property
        Public Property TipoCalculo() As Double
            Get
                Return _TipoCalculo
            End Get
            Set(ByVal Value As Double)
                _TipoCalculo = Value
            End Set
        End Property
        Public Property IdProcedimiento() As Integer
            Get
                Return _IdProcedimiento
            End Get
            Set(ByVal Value As Integer)
                _IdProcedimiento = Value
            End Set
        End Property
        Public Property Cap1() As Double
            Get
                Return _Cap1
            End Get
            Set(ByVal Value As Double)
                _Cap1 = Value
            End Set
        End Property
        Public Property Cap2() As Double
            Get
                Return _Cap2
            End Get
            Set(ByVal Value As Double)
                _Cap2 = Value
            End Set
        End Property
        Public Property Cap3() As Double
            Get
                Return _Cap3
            End Get
            Set(ByVal Value As Double)
                _Cap3 = Value
            End Set
        End Property
        Public Property Total() As Double
            Get
                Return _Total
            End Get
            Set(ByVal Value As Double)
                _Total = Value
            End Set
        End Property
        Public Property Exento() As Double
            Get
                Return _Exento
            End Get
            Set(ByVal Value As Double)
                _Exento = Value
            End Set
        End Property
        Public Property Gravado() As Double
            Get
                Return _Gravado
            End Get
            Set(ByVal Value As Double)
                _Gravado = Value
            End Set
        End Property
        ''' <summary>
        ''' Unlike the coded names elsewhere, these constants mostly repeat the property identifier.
        ''' Id maps to "num_doc" and Gravado to "Grabado". Code that derives the external name from
        ''' the property name instead of reading this constant would get those two wrong.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "num_doc"
            Public Const Clave As String = "Clave"
            Public Const Descripcion As String = "Descripcion"
            Public Const Orden As String = "Orden"
            Public Const TipoCalculo As String = "TipoCalculo"
            Public Const IdProcedimiento As String = "IdProcedimiento"
            Public Const Cap1 As String = "Cap1"
            Public Const Cap2 As String = "Cap2"
            Public Const Cap3 As String = "Cap3"
            Public Const Total As String = "Total"
            Public Const Exento As String = "Exento"
            Public Const Gravado As String = "Grabado"
        End Class
    End Class
End Namespace
Namespace Zalbeno.EntityObjects
    ''' <summary>
    ''' Record with two key-like strings, ClaveExcentos and Clave, which map to names with different
    ''' prefixes (txt and cve). The object does not relate them.
    ''' </summary>
    Public Class CLS_ConceptosExcentosInfo
        Private _Id As Integer
        Private _Descripcion As String
        Private _ClaveExcentos As String
        Private _Clave As String
        Private _TIPO As String
        Public Property Id() As Integer
            Get
                Return _Id
            End Get
            Set(ByVal Value As Integer)
                _Id = Value
            End Set
        End Property
        Public Property Descripcion() As String
            Get
                Return _Descripcion
            End Get
            Set(ByVal Value As String)
                _Descripcion = Value
            End Set
        End Property
        Public Property ClaveExcentos() As String
            Get
                Return _ClaveExcentos
            End Get
            Set(ByVal Value As String)
                _ClaveExcentos = Value
            End Set
        End Property
        Public Property Clave() As String
            Get
                Return _Clave
            End Get
            Set(ByVal Value As String)
                _Clave = Value
            End Set
        End Property
        Public Property TIPO() As String
            Get
                Return _TIPO
            End Get
            Set(ByVal Value As String)
                _TIPO = Value
            End Set
        End Property
        ''' <summary>
        ''' TIPO repeats its property identifier as its string, while the other four map to coded
        ''' names. Id again uses the mixed-case "Num_Doc".
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Descripcion As String = "txt88"
            Public Const ClaveExcentos As String = "txt89"
            Public Const Clave As String = "cve106"
            Public Const TIPO As String = "TIPO"
        End Class
    End Class
End Namespace
