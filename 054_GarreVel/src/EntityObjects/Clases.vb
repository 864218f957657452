' Defines plain data-holder classes for payroll concept rows and their headers, payroll periods,
' material loans, profiles with their entries, profile-to-user assignments and course schedules.
' Each class pairs string constants, which give a text name per property, with properties that
' only store and return a value, with no conversion or validation. Nothing here reads or writes
' storage, and nothing links a constant to its property except a matching name, so other code must
' copy values in and out by that pairing. CLS_PercepcionYDeduccionInfo is the only type that holds
' another type, through its Detalle list. No class has a constructor, so every field starts at its
' type default: Nothing for String and List, 0 for Integer and Double, and Date.MinValue for Date.
Namespace EntityObjects

#Region "Percepcion Y Deduccion Nomina"

    ''' <summary>
    ''' Holds one detail row: a date, a description, a concept key and three Double amounts. It has
    ''' no reference back to a header object; it belongs to a header only by being placed in that
    ''' header's Detalle list, and its own Id is whatever the caller sets.
    ''' </summary>
    Public Class CLS_PercepcionYDeduccionDETInfo

        ''' <summary>
        ''' These are Const members, not properties, so the texts are fixed at compile time and are
        ''' read without an instance, as CLS_PercepcionYDeduccionDETInfo.FieldNames.Fecha.
        ''' </summary>
        Public Class FieldNames

            ''' <summary>
            ''' The Num_Doc text is the Id name in every FieldNames class in this namespace, so a
            ''' lookup by that name alone cannot tell which record kind a value came from.
            ''' </summary>
            Public Const Id As String = "Num_Doc"
            Public Const Fecha As String = "fha254"
            Public Const Descripcion As String = "txt255"
            Public Const Concepto As String = "cve164"
            Public Const Percepcion As String = "num125"
            Public Const Deduccion As String = "num126"
            Public Const Formulas As String = "num127"
        End Class

        ''' <summary>
        ''' Integer, so it reads 0 until set, and an unset object cannot be told apart from one
        ''' whose Id really is 0.
        ''' </summary>
        Private _Id As Integer
        Public Property Id() As Integer
            Get
                Return _Id
            End Get
            Set(ByVal value As Integer)
                _Id = value
            End Set
        End Property

        ''' <summary>
        ''' Date and DateTime are the same .NET type, which is why the setter can take Date while
        ''' the property is declared DateTime; an unset value reads as Date.MinValue.
        ''' </summary>
        Private _Fecha As DateTime
        Public Property Fecha() As DateTime
            Get
                Return _Fecha
            End Get
            Set(ByVal value As Date)
                _Fecha = value
            End Set
        End Property

        Private _Descripcion As String
        Public Property Descripcion() As String
            Get
                Return _Descripcion
            End Get
            Set(ByVal value As String)
                _Descripcion = value
            End Set
        End Property

        ''' <summary>
        ''' Kept as String, not a number, so a key with leading zeros or letters is stored exactly
        ''' as given.
        ''' </summary>
        Private _Concepto As String
        Public Property Concepto() As String
            Get
                Return _Concepto
            End Get
            Set(ByVal value As String)
                _Concepto = value
            End Set
        End Property

        ''' <summary>
        ''' Percepcion and Deduccion are separate fields and no member computes a net from them; a
        ''' caller wanting one works it out itself, for example 1500.0 minus 250.0 gives 1250.0.
        ''' </summary>
        Private _Percepcion As Double
        Public Property Percepcion() As Double
            Get
                Return _Percepcion
            End Get
            Set(ByVal value As Double)
                _Percepcion = value
            End Set
        End Property

        Private _Deduccion As Double
        Public Property Deduccion() As Double
            Get
                Return _Deduccion
            End Get
            Set(ByVal value As Double)
                _Deduccion = value
            End Set
        End Property

        ''' <summary>
        ''' Stored as a Double like the amounts, so it can only carry a number, never formula text.
        ''' </summary>
        Private _Formulas As Double
        Public Property Formulas() As Double
            Get
                Return _Formulas
            End Get
            Set(ByVal value As Double)
                _Formulas = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Header record that owns a list of CLS_PercepcionYDeduccionDETInfo rows; besides Id, Oculto
    ''' is its only value.
    ''' </summary>
    Public Class CLS_PercepcionYDeduccionInfo

        ''' <summary>
        ''' Only two names are listed here; Detalle has no constant because it is a list of objects,
        ''' not a single value.
        ''' </summary>
        Public Class FieldNames

            Public Const Id As String = "Num_Doc"
            Public Const Oculto As String = "txt253"
        End Class

        Private _Id As Integer
        Public Property Id() As Integer
            Get
                Return _Id
            End Get
            Set(ByVal value As Integer)
                _Id = value
            End Set
        End Property

        Private _Oculto As String
        Public Property Oculto() As String
            Get
                Return _Oculto
            End Get
            Set(ByVal value As String)
                _Oculto = value
            End Set
        End Property

        ''' <summary>
        ''' Starts as Nothing because no constructor creates a list, so calling Detalle.Add on a
        ''' fresh object throws NullReferenceException until a new List is assigned.
        ''' </summary>
        Private _Detalle As List(Of CLS_PercepcionYDeduccionDETInfo)
        ''' <summary>
        ''' The getter hands back the stored list itself, so adding or removing through the result
        ''' changes this object's rows, and the setter replaces the whole list by reference.
        ''' </summary>
        Public Property Detalle() As List(Of CLS_PercepcionYDeduccionDETInfo)
            Get
                Return _Detalle
            End Get
            Set(ByVal value As List(Of CLS_PercepcionYDeduccionDETInfo))
                _Detalle = value
            End Set
        End Property

    End Class

#End Region

#Region "Periodos nomina"

    ''' <summary>
    ''' Describes one period: start and end dates, year, month and bimester values held as text, two
    ''' Especial and two Descanso text values, two keys and a Double day count.
    ''' </summary>
    Public Class CLS_PeriodosInfo

        ''' <summary>
        ''' Each constant is only a text name; the properties below never read them.
        ''' </summary>
        Public Class FieldNames

            Public Const Id As String = "Num_Doc"
            Public Const Descripcion As String = "txt270"
            Public Const Status As String = "txt270"
            Public Const FechaInicio As String = "fha272"
            Public Const FechaFinal As String = "fha273"
            Public Const AnoInicio As String = "txt274"
            Public Const AnoFinal As String = "txt275"
            Public Const MesInicio As String = "txt276"
            Public Const MesFinal As String = "txt277"
            Public Const MesAcumulacion As String = "txt278"
            Public Const BimestreInicio As String = "txt279"
            Public Const BimestreFinal As String = "txt280"
            Public Const Especial1 As String = "txt281"
            Public Const Especial2 As String = "txt282"
            Public Const Descanso1 As String = "txt283"
            Public Const Descanso2 As String = "txt284"
            ''' <summary>
            ''' TipoNomina and Periodo use the same cve-style names as the other key constants in
            ''' this namespace, and their properties are Strings.
            ''' </summary>
            Public Const TipoNomina As String = "cve170"
            Public Const Periodo As String = "cve174"
            Public Const Dias As String = "num130"
        End Class

        ''' <summary>
        ''' Integer id, 0 until a caller sets it.
        ''' </summary>
        Private _Id As Integer
        Public Property Id() As Integer
            Get
                Return _Id
            End Get
            Set(ByVal value As Integer)
                _Id = value
            End Set
        End Property

        Private _Descripcion As String
        Public Property Descripcion() As String
            Get
                Return _Descripcion
            End Get
            Set(ByVal value As String)
                _Descripcion = value
            End Set
        End Property

        Private _Status As String
        Public Property Status() As String
            Get
                Return _Status
            End Get
            Set(ByVal value As String)
                _Status = value
            End Set
        End Property

        ''' <summary>
        ''' FechaInicio and FechaFinal have no check that one comes before the other; the setters
        ''' accept any pair, and both read Date.MinValue when unset.
        ''' </summary>
        Private _FechaInicio As Date
        Public Property FechaInicio() As Date
            Get
                Return _FechaInicio
            End Get
            Set(ByVal value As Date)
                _FechaInicio = value
            End Set
        End Property

        Private _FechaFinal As Date
        Public Property FechaFinal() As Date
            Get
                Return _FechaFinal
            End Get
            Set(ByVal value As Date)
                _FechaFinal = value
            End Set
        End Property

        ''' <summary>
        ''' Years, months and bimesters are Strings, so any ordering is by text: under ordinal
        ''' comparison "10" sorts before "9" because the first characters compare '1' against '9'.
        ''' </summary>
        Private _AnoInicio As String
        Public Property AnoInicio() As String
            Get
                Return _AnoInicio
            End Get
            Set(ByVal value As String)
                _AnoInicio = value
            End Set
        End Property

        Private _AnoFinal As String
        Public Property AnoFinal() As String
            Get
                Return _AnoFinal
            End Get
            Set(ByVal value As String)
                _AnoFinal = value
            End Set
        End Property

        Private _MesInicio As String
        Public Property MesInicio() As String
            Get
                Return _MesInicio
            End Get
            Set(ByVal value As String)
                _MesInicio = value
            End Set
        End Property

        Private _MesFinal As String
        Public Property MesFinal() As String
            Get
                Return _MesFinal
            End Get
            Set(ByVal value As String)
                _MesFinal = value
            End Set
        End Property

        ''' <summary>
        ''' MesAcumulacion is a separate text value; nothing derives it from MesInicio or MesFinal.
        ''' </summary>
        Private _MesAcumulacion As String
        Public Property MesAcumulacion() As String
            Get
                Return _MesAcumulacion
            End Get
            Set(ByVal value As String)
                _MesAcumulacion = value
            End Set
        End Property

        Private _BimestreInicio As String
        Public Property BimestreInicio() As String
            Get
                Return _BimestreInicio
            End Get
            Set(ByVal value As String)
                _BimestreInicio = value
            End Set
        End Property

        Private _BimestreFinal As String
        Public Property BimestreFinal() As String
            Get
                Return _BimestreFinal
            End Get
            Set(ByVal value As String)
                _BimestreFinal = value
            End Set
        End Property

        ''' <summary>
        ''' Especial1 and Especial2, like Descanso1 and Descanso2 below, are free text with no
        ''' format enforced by the setter.
        ''' </summary>
        Private _Especial1 As String
        Public Property Especial1() As String
            Get
                Return _Especial1
            End Get
            Set(ByVal value As String)
                _Especial1 = value
            End Set
        End Property

        Private _Especial2 As String
        Public Property Especial2() As String
            Get
                Return _Especial2
            End Get
            Set(ByVal value As String)
                _Especial2 = value
            End Set
        End Property

        Private _Descanso1 As String
        Public Property Descanso1() As String
            Get
                Return _Descanso1
            End Get
            Set(ByVal value As String)
                _Descanso1 = value
            End Set
        End Property

        Private _Descanso2 As String
        Public Property Descanso2() As String
            Get
                Return _Descanso2
            End Get
            Set(ByVal value As String)
                _Descanso2 = value
            End Set
        End Property

        Private _TipoNomina As String
        Public Property TipoNomina() As String
            Get
                Return _TipoNomina
            End Get
            Set(ByVal value As String)
                _TipoNomina = value
            End Set
        End Property

        Private _Periodo As String
        Public Property Periodo() As String
            Get
                Return _Periodo
            End Get
            Set(ByVal value As String)
                _Periodo = value
            End Set
        End Property

        ''' <summary>
        ''' Dias is a stored Double, not derived from the two dates; a period from the 1st to the
        ''' 15th holds 14, 15 or any other number the caller sets.
        ''' </summary>
        Private _Dias As Double
        Public Property Dias() As Double
            Get
                Return _Dias
            End Get
            Set(ByVal value As Double)
                _Dias = value
            End Set
        End Property

    End Class

#End Region

    ''' <summary>
    ''' One loan record: a worker key and three name parts, a material key and text, quantity, unit,
    ''' cost and serial number, the delivery and Devolver dates, and the Entregado, Saldo and
    ''' Recibio values.
    ''' </summary>
    Public Class CLS_PrestamoMaterialesInfo

        ''' <summary>
        ''' Names for the loan properties; the Id text matches the other FieldNames classes.
        ''' </summary>
        Public Class FieldNames

            Public Const Id As String = "Num_Doc"
            Public Const ClaveTrabajador As String = "cve187"
            Public Const ApPaterno As String = "txt349"
            Public Const ApMaterno As String = "txt350"
            Public Const Nombre As String = "txt351"
            Public Const FechaEntrega As String = "fha343"
            Public Const ClaveMaterial As String = "cve188"
            Public Const Material As String = "txt344"
            Public Const Cantidad As String = "num159"
            Public Const Medida As String = "txt345"
            Public Const Costo As String = "num160"
            Public Const NoSerie As String = "txt346"
            Public Const Devolver As String = "fha347"
            Public Const Entregado As String = "txt348"
            Public Const Saldo As String = "num161"
            Public Const Recibio As String = "txt353"
        End Class

        Private _Id As Integer
        ''' <summary>
        ''' No access modifier is written, and in Visual Basic a property declared in a class
        ''' without one is Public, so Id is as visible as the properties around it.
        ''' </summary>
        Property Id() As Integer
            Get
                Return _Id
            End Get
            Set(ByVal value As Integer)
                _Id = value
            End Set
        End Property

        ''' <summary>
        ''' The worker key is a String and is not checked against anything here.
        ''' </summary>
        Private _ClaveTrabajador As String
        Public Property ClaveTrabajador() As String
            Get
                Return _ClaveTrabajador
            End Get
            Set(ByVal value As String)
                _ClaveTrabajador = value
            End Set
        End Property

        ''' <summary>
        ''' The person's name is split into ApPaterno, ApMaterno and Nombre, and nothing here joins
        ''' them; a caller building one line concatenates them, for example Nombre &amp; " " &amp;
        ''' ApPaterno &amp; " " &amp; ApMaterno.
        ''' </summary>
        Private _ApPaterno As String
        Public Property ApPaterno() As String
            Get
                Return _ApPaterno
            End Get
            Set(ByVal value As String)
                _ApPaterno = value
            End Set
        End Property

        Private _ApMaterno As String
        Public Property ApMaterno() As String
            Get
                Return _ApMaterno
            End Get
            Set(ByVal value As String)
                _ApMaterno = value
            End Set
        End Property

        Private _Nombre As String
        Public Property Nombre() As String
            Get
                Return _Nombre
            End Get
            Set(ByVal value As String)
                _Nombre = value
            End Set
        End Property

        ''' <summary>
        ''' FechaEntrega and Devolver are plain DateTime, not Nullable, so an unset date reads as
        ''' Date.MinValue rather than Nothing; callers that need "no date" must test for that value.
        ''' </summary>
        Private _FechaEntrega As DateTime
        Public Property FechaEntrega() As DateTime
            Get
                Return _FechaEntrega
            End Get
            Set(ByVal value As DateTime)
                _FechaEntrega = value
            End Set
        End Property

        Private _ClaveMaterial As String
        Public Property ClaveMaterial() As String
            Get
                Return _ClaveMaterial
            End Get
            Set(ByVal value As String)
                _ClaveMaterial = value
            End Set
        End Property

        Private _Material As String
        Public Property Material() As String
            Get
                Return _Material
            End Get
            Set(ByVal value As String)
                _Material = value
            End Set
        End Property

        ''' <summary>
        ''' Cantidad and Costo are binary Doubles, so sums can carry rounding, for example 0.1 + 0.2
        ''' gives 0.30000000000000004; round before comparing or displaying.
        ''' </summary>
        Private _Cantidad As Double
        Public Property Cantidad() As Double
            Get
                Return _Cantidad
            End Get
            Set(ByVal value As Double)
                _Cantidad = value
            End Set
        End Property

        Private _Medida As String
        Public Property Medida() As String
            Get
                Return _Medida
            End Get
            Set(ByVal value As String)
                _Medida = value
            End Set
        End Property

        Private _Costo As Double
        Public Property Costo() As Double
            Get
                Return _Costo
            End Get
            Set(ByVal value As Double)
                _Costo = value
            End Set
        End Property

        ''' <summary>
        ''' NoSerie is text, so serial numbers with letters or leading zeros are kept unchanged.
        ''' </summary>
        Private _NoSerie As String
        Public Property NoSerie() As String
            Get
                Return _NoSerie
            End Get
            Set(ByVal value As String)
                _NoSerie = value
            End Set
        End Property

        Private _Devolver As DateTime
        Public Property Devolver() As DateTime
            Get
                Return _Devolver
            End Get
            Set(ByVal value As DateTime)
                _Devolver = value
            End Set
        End Property

        ''' <summary>
        ''' Entregado is a String, not a Boolean, so any text is accepted and the caller decides
        ''' which values count as delivered.
        ''' </summary>
        Private _Entregado As String
        Public Property Entregado() As String
            Get
                Return _Entregado
            End Get
            Set(ByVal value As String)
                _Entregado = value
            End Set
        End Property

        ''' <summary>
        ''' Saldo is stored, not computed from Cantidad or Costo, so it changes only when a caller
        ''' sets it.
        ''' </summary>
        Private _Saldo As Double
        Public Property Saldo() As Double
            Get
                Return _Saldo
            End Get
            Set(ByVal value As Double)
                _Saldo = value
            End Set
        End Property

        Private _Recibio As String
        Public Property Recibio() As String
            Get
                Return _Recibio
            End Get
            Set(ByVal value As String)
                _Recibio = value
            End Set
        End Property


    End Class

    ''' <summary>
    ''' Groups two nested types: Header for one profile's own values and Details for its entries.
    ''' The outer class has no members of its own, and no property links a Header to its Details; a
    ''' Details object instead carries the profile key as text in ClavePefil.
    ''' </summary>
    Public Class CLS_Profiles_INFO

#Region "Header"
        ''' <summary>
        ''' Header holds both the name constants and the instance properties. The trailing
        ''' underscore keeps each constant apart from its property, since Visual Basic names are
        ''' case-insensitive and a Const Clave would clash with Property Clave.
        ''' </summary>
        Public Class Header
            Public Const Clave_ As String = "Clave"
            Public Const Descripcion_ As String = "Descripcion"
            Public Const UsuarioAlta_ As String = "UsuarioAlta"
            Public Const FhaAlta_ As String = "FhaAlta"
            Public Const UsuarioMod_ As String = "UsuarioMod"
            Public Const FhaMod_ As String = "FhaMod"

            ''' <summary>
            ''' Clave is the key that Details rows repeat in their ClavePefil property.
            ''' </summary>
            Private m_Clave As String
            Public Property Clave() As String
                Get
                    Return m_Clave
                End Get
                Set(ByVal value As String)
                    m_Clave = value
                End Set
            End Property

            Private m_Descripcion As String
            Public Property Descripcion() As String
                Get
                    Return m_Descripcion
                End Get
                Set(ByVal value As String)
                    m_Descripcion = value
                End Set
            End Property

            ''' <summary>
            ''' Nothing here fills UsuarioAlta, FhaAlta, UsuarioMod or FhaMod automatically; the
            ''' caller must set each user and date pair itself.
            ''' </summary>
            Private m_UsuarioAlta As String
            Public Property UsuarioAlta() As String
                Get
                    Return m_UsuarioAlta
                End Get
                Set(ByVal value As String)
                    m_UsuarioAlta = value
                End Set
            End Property

            ''' <summary>
            ''' Reads Date.MinValue until set, as does FhaMod below.
            ''' </summary>
            Private m_FhaAlta As Date
            Public Property FhaAlta() As Date
                Get
                    Return m_FhaAlta
                End Get
                Set(ByVal value As Date)
                    m_FhaAlta = value
                End Set
            End Property


            Private m_UsuarioMod As String
            Public Property UsuarioMod() As String
                Get
                    Return m_UsuarioMod
                End Get
                Set(ByVal value As String)
                    m_UsuarioMod = value
                End Set
            End Property

            Private m_FhaMod As Date
            Public Property FhaMod() As Date
                Get
                    Return m_FhaMod
                End Get
                Set(ByVal value As Date)
                    m_FhaMod = value
                End Set
            End Property

        End Class
#End Region

#Region "Details"
        ''' <summary>
        ''' One profile entry. It carries the profile key as text plus three Integers, IdDet, Id and
        ''' IdPadre, each 0 until set.
        ''' </summary>
        Public Class Details
            Public Const IdDet_ As String = "id_det"
            ''' <summary>
            ''' Same "Clave_Perfil" text as CLS_ProfileUser_INFO.Fields.ClavePefil_, so both types
            ''' name the profile key identically.
            ''' </summary>
            Public Const ClavePerfil_ As String = "Clave_Perfil"
            Public Const Id_ As String = "Id"
            ''' <summary>
            ''' Constant texts here mix suffixes and letter case ("IdPadre00", "Opcion00",
            ''' "permiso"), so any case-sensitive match against them needs the exact text.
            ''' </summary>
            Public Const IdPadre_ As String = "IdPadre00"
            Public Const TipoDato_ As String = "TipoDato"
            Public Const Opcion_ As String = "Opcion00"
            Public Const ClaveDato_ As String = "Clave_Dato"
            Public Const Permiso_ As String = "permiso"

            Private m_IdDet As Integer
            Public Property IdDet() As Integer
                Get
                    Return m_IdDet
                End Get
                Set(ByVal value As Integer)
                    m_IdDet = value
                End Set
            End Property

            Private m_ClavePerfil As String
            ''' <summary>
            ''' Exposed as ClavePefil while the field and the constant use ClavePerfil; code that
            ''' binds by property name, such as reflection or data binding, must use the ClavePefil
            ''' spelling.
            ''' </summary>
            Public Property ClavePefil() As String
                Get
                    Return m_ClavePerfil
                End Get
                Set(ByVal value As String)
                    m_ClavePerfil = value
                End Set
            End Property

            Private m_Id As Integer
            Public Property Id() As Integer
                Get
                    Return m_Id
                End Get
                Set(ByVal value As Integer)
                    m_Id = value
                End Set
            End Property

            Private m_IdPadre As Integer
            Public Property IdPadre() As Integer
                Get
                    Return m_IdPadre
                End Get
                Set(ByVal value As Integer)
                    m_IdPadre = value
                End Set
            End Property

            Private m_TipoDato As String
            Public Property TipoDato() As String
                Get
                    Return m_TipoDato
                End Get
                Set(ByVal value As String)
                    m_TipoDato = value
                End Set
            End Property


            ''' <summary>
            ''' The field is m_Option, but outside code sees only the property Opcion.
            ''' </summary>
            Private m_Option As String
            Public Property Opcion() As String
                Get
                    Return m_Option
                End Get
                Set(ByVal value As String)
                    m_Option = value
                End Set
            End Property

            ''' <summary>
            ''' ClaveDato and TipoDato are free text; the setters impose no list of allowed values.
            ''' </summary>
            Private m_ClaveDato As String
            Public Property ClaveDato() As String
                Get
                    Return m_ClaveDato
                End Get
                Set(ByVal value As String)
                    m_ClaveDato = value
                End Set
            End Property

            ''' <summary>
            ''' Stored as an Integer with no range check, so any value, including a negative one, is
            ''' kept as given.
            ''' </summary>
            Private m_Permiso As Integer
            Public Property Permiso() As Integer
                Get
                    Return m_Permiso
                End Get
                Set(ByVal value As Integer)
                    m_Permiso = value
                End Set
            End Property

        End Class
#End Region

    End Class

    ''' <summary>
    ''' Holds one nested class, Fields, that both names and carries the values tying a user key to a
    ''' profile key, with creation and change stamps and two request values.
    ''' </summary>
    Public Class CLS_ProfileUser_INFO

#Region "Fields"
        ''' <summary>
        ''' Unlike the other classes, constants and properties share this one nested class, so a
        ''' Fields instance is itself the record and the outer class adds nothing.
        ''' </summary>
        Public Class Fields
            Public Const Claveusuario_ As String = "Clave_usuario"
            Public Const Nombre_ As String = ""
            Public Const ClavePefil_ As String = "Clave_Perfil"
            ''' <summary>
            ''' The texts differ in letter case from similar names elsewhere ("UsuarioALta" here,
            ''' "UsuarioAlta" in the profile Header; "REq_Modificar"), so case-sensitive matching
            ''' needs these exact spellings.
            ''' </summary>
            Public Const UsuarioAlta_ As String = "UsuarioALta"
            Public Const FhaAlta_ As String = "FhaAlta"
            Public Const UsuarioMod_ As String = "UsuarioMod"
            Public Const FhaMod_ As String = "FhaMod"
            Public Const ReqAcceso_ As String = "Req_Acceso"
            Public Const ReqModificar_ As String = "REq_Modificar"

            Private m_claveUsuario As String
            Public Property ClaveUsuario() As String
                Get
                    Return m_claveUsuario
                End Get
                Set(ByVal value As String)
                    m_claveUsuario = value
                End Set
            End Property

            Private m_Nombre As String
            Public Property Nombre() As String
                Get
                    Return m_Nombre
                End Get
                Set(ByVal value As String)
                    m_Nombre = value
                End Set
            End Property

            ''' <summary>
            ''' ClavePerfil holds the same profile key that CLS_Profiles_INFO.Header.Clave holds;
            ''' nothing here checks that the profile exists.
            ''' </summary>
            Private m_ClavePerfil As String
            Public Property ClavePerfil() As String
                Get
                    Return m_ClavePerfil
                End Get
                Set(ByVal value As String)
                    m_ClavePerfil = value
                End Set
            End Property

            Private m_UsuarioAlta As String
            Public Property UsuarioAlta() As String
                Get
                    Return m_UsuarioAlta
                End Get
                Set(ByVal value As String)
                    m_UsuarioAlta = value
                End Set
            End Property

            Private m_FhaAlta As Date
            Public Property FhaAlta() As Date
                Get
                    Return m_FhaAlta
                End Get
                Set(ByVal value As Date)
                    m_FhaAlta = value
                End Set
            End Property

            Private m_UsuarioMod As String
            ''' <summary>
            ''' Exposed as UsurioMod while the field is m_UsuarioMod; code binding by property name
            ''' must use the UsurioMod spelling.
            ''' </summary>
            Public Property UsurioMod() As String
                Get
                    Return m_UsuarioMod
                End Get
                Set(ByVal value As String)
                    m_UsuarioMod = value
                End Set
            End Property

            ''' <summary>
            ''' Like FhaAlta, reads Date.MinValue until set.
            ''' </summary>
            Private m_FhaMod As Date
            Public Property FhaMod() As Date
                Get
                    Return m_FhaMod
                End Get
                Set(ByVal value As Date)
                    m_FhaMod = value
                End Set
            End Property

            Private m_ReqAcceso As String
            ''' <summary>
            ''' Exposed as ReqAcesso while the field and constant use ReqAcceso; binding by property
            ''' name needs the ReqAcesso spelling.
            ''' </summary>
            Public Property ReqAcesso() As String
                Get
                    Return m_ReqAcceso
                End Get
                Set(ByVal value As String)
                    m_ReqAcceso = value
                End Set
            End Property

            ''' <summary>
            ''' ReqAcceso and ReqModificar are Strings, not Booleans, so any text is accepted and
            ''' the caller decides which values count as required.
            ''' </summary>
            Private m_ReqModificar As String
            Public Property ReqModificar() As String
                Get
                    Return m_ReqModificar

                End Get
                Set(ByVal value As String)
                    m_ReqModificar = value
                End Set
            End Property

        End Class
#End Region

    End Class

#Region "Programacion de Cursos"

    ''' <summary>
    ''' One scheduled course: description, place and name texts, start and end dates with a separate
    ''' start time, state and worker texts, course and instructor keys, and Double quota, duration,
    ''' cost, resource and evaluation values.
    ''' </summary>
    Public Class CLS_ProgramacionCursosInfo
        Public Class FieldNames

            ''' <summary>
            ''' The Id text again matches the other FieldNames classes in this namespace.
            ''' </summary>
            Public Const Id As String = "Num_Doc"
            Public Const Descripcion As String = "txt451"
            Public Const Lugar As String = "txt452"
            Public Const Nombre As String = "txt453"
            Public Const FechaInicio As String = "fha454"
            Public Const FechaFin As String = "fha455"
            Public Const HoraInicial As String = "txt456"
            Public Const Estado As String = "txt457"
            Public Const Trabajadores As String = "txt458"
            Public Const ClaveCurso As String = "cve230"
            Public Const ClaveInstructor As String = "cve231"
            Public Const CupoMinimo As String = "num242"
            Public Const CupoMaximo As String = "num243"
            Public Const DuracionDias As String = "num244"
            Public Const DuracionHoras As String = "num245"
            Public Const CostoInstructor As String = "num256"
            Public Const Gastos As String = "num257"
            Public Const CostoporPersona As String = "num258"
            Public Const RecursosNecesarios As String = "num267"
            Public Const Evaluaciones As String = "num271"
        End Class

        Private _Id As Integer
        Public Property Id() As Integer
            Get
                Return _Id
            End Get
            Set(ByVal value As Integer)
                _Id = value
            End Set
        End Property

        Private _Descripcion As String
        Public Property Descripcion() As String
            Get
                Return _Descripcion
            End Get
            Set(ByVal value As String)
                _Descripcion = value
            End Set
        End Property

        Private _Lugar As String
        Public Property Lugar() As String
            Get
                Return _Lugar
            End Get
            Set(ByVal value As String)
                _Lugar = value
            End Set
        End Property

        Private _Nombre As String
        Public Property Nombre() As String
            Get
                Return _Nombre
            End Get
            Set(ByVal value As String)
                _Nombre = value
            End Set
        End Property

        Private _FechaInicio As Date
        Public Property FechaInicio() As Date
            Get
                Return _FechaInicio
            End Get
            Set(ByVal value As Date)
                _FechaInicio = value
            End Set
        End Property

        ''' <summary>
        ''' FechaFin has no check against FechaInicio; any pair is stored.
        ''' </summary>
        Private _FechaFin As Date
        Public Property FechaFin() As Date
            Get
                Return _FechaFin
            End Get
            Set(ByVal value As Date)
                _FechaFin = value
            End Set
        End Property

        ''' <summary>
        ''' HoraInicial is text kept apart from FechaInicio, so setting a start time here does not
        ''' change the time part of FechaInicio, and the reverse is also true.
        ''' </summary>
        Private _HoraInicial As String
        Public Property HoraInicial() As String
            Get
                Return _HoraInicial
            End Get
            Set(ByVal value As String)
                _HoraInicial = value
            End Set
        End Property

        Private _Estado As String
        Public Property Estado() As String
            Get
                Return _Estado
            End Get
            Set(ByVal value As String)
                _Estado = value
            End Set
        End Property

        ''' <summary>
        ''' Trabajadores is a single String, not a list, so whatever it holds is one text value.
        ''' </summary>
        Private _Trabajadores As String
        Public Property Trabajadores() As String
            Get
                Return _Trabajadores
            End Get
            Set(ByVal value As String)
                _Trabajadores = value
            End Set
        End Property

        Private _ClaveCurso As String
        Public Property ClaveCurso() As String
            Get
                Return _ClaveCurso
            End Get
            Set(ByVal value As String)
                _ClaveCurso = value
            End Set
        End Property

        Private _ClaveInstructor As String
        Public Property ClaveInstructor() As String
            Get
                Return _ClaveInstructor
            End Get
            Set(ByVal value As String)
                _ClaveInstructor = value
            End Set
        End Property

        ''' <summary>
        ''' CupoMinimo and CupoMaximo have no cross-check; setting 20 and then 10 keeps both exactly
        ''' as given.
        ''' </summary>
        Private _CupoMinimo As Double
        Public Property CupoMinimo() As Double
            Get
                Return _CupoMinimo
            End Get
            Set(ByVal value As Double)
                _CupoMinimo = value
            End Set
        End Property

        Private _CupoMaximo As Double
        Public Property CupoMaximo() As Double
            Get
                Return _CupoMaximo
            End Get
            Set(ByVal value As Double)
                _CupoMaximo = value
            End Set
        End Property

        ''' <summary>
        ''' DuracionDias and DuracionHoras are independent Doubles; neither is derived from the
        ''' other or from the dates.
        ''' </summary>
        Private _DuracionDias As Double
        Public Property DuracionDias() As Double
            Get
                Return _DuracionDias
            End Get
            Set(ByVal value As Double)
                _DuracionDias = value
            End Set
        End Property

        Private _DuracionHoras As Double
        Public Property DuracionHoras() As Double
            Get
                Return _DuracionHoras
            End Get
            Set(ByVal value As Double)
                _DuracionHoras = value
            End Set
        End Property

        ''' <summary>
        ''' CostoInstructor, Gastos and CostoporPersona are all stored values. CostoporPersona is
        ''' not computed from the other two, so a caller wanting a share computes and sets it, for
        ''' example (3000 + 600) / 12 gives 300.
        ''' </summary>
        Private _CostoInstructor As Double
        Public Property CostoInstructor() As Double
            Get
                Return _CostoInstructor
            End Get
            Set(ByVal value As Double)
                _CostoInstructor = value
            End Set
        End Property

        Private _Gastos As Double
        Public Property Gastos() As Double
            Get
                Return _Gastos
            End Get
            Set(ByVal value As Double)
                _Gastos = value
            End Set
        End Property

        Private _CostoporPersona As Double
        Public Property CostoporPersona() As Double
            Get
                Return _CostoporPersona
            End Get
            Set(ByVal value As Double)
                _CostoporPersona = value
            End Set
        End Property

        ''' <summary>
        ''' Stored as a Double, so it holds a number, not a list of resources.
        ''' </summary>
        Private _RecursosNecesarios As Double
        Public Property RecursosNecesarios() As Double
            Get
                Return _RecursosNecesarios
            End Get
            Set(ByVal value As Double)
                _RecursosNecesarios = value
            End Set
        End Property


        ''' <summary>
        ''' Evaluaciones is also a Double with no range check; its value is only what the caller
        ''' last set.
        ''' </summary>
        Private _Evaluaciones As Double
        Public Property Evaluaciones() As Double
            Get
                Return _Evaluaciones
            End Get
            Set(ByVal value As Double)
                _Evaluaciones = value
            End Set
        End Property


    End Class

#End Region

End Namespace
