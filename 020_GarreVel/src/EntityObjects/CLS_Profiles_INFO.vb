' Describes a profile as two nested classes, Header and Details, each combining Const column names
' ending in an underscore with private backing fields behind plain get/set properties. Header
' holds a key, a description and creation and modification user/date pairs; Details holds integer
' ids, a profile key, type, option and data-key strings and an integer Permiso. The outer class
' has no members and, unlike CLS_PercepcionYDeduccionInfo, keeps no list of detail rows, so
' grouping Details under a Header is left to the caller.
Namespace EntityObjects
    Public Class CLS_Profiles_INFO
        ''' <summary>
        ''' Each constant here names the column for the property of the same name without the
        ''' underscore, e.g. Descripcion_ gives "Descripcion".
        ''' </summary>
        Public Class Header
            Public Const Clave_ As String = "Clave"
            Public Const Descripcion_ As String = "Descripcion"
            Public Const UsuarioAlta_ As String = "UsuarioAlta"
            Public Const FhaAlta_ As String = "FhaAlta"
            Public Const UsuarioMod_ As String = "UsuarioMod"
            Public Const FhaMod_ As String = "FhaMod"
            ''' <summary>
            ''' Until set, strings are Nothing and both dates are DateTime.MinValue.
            ''' </summary>
            Private m_Clave As String
            Private m_Descripcion As String
            Private m_UsuarioAlta As String
            Private m_FhaAlta As DateTime
            Private m_UsuarioMod As String
            Private m_FhaMod As DateTime

            ''' <summary>
            ''' Each property stores and returns its value unchanged, so no length, case or null
            ''' rule is applied here.
            ''' </summary>
            Public Property Clave() As String
                Get
                    Return m_Clave
                End Get
                Set(ByVal Value As String)
                    m_Clave = Value
                End Set
            End Property

            Public Property Descripcion() As String
                Get
                    Return m_Descripcion
                End Get
                Set(ByVal Value As String)
                    m_Descripcion = Value
                End Set
            End Property

            Public Property UsuarioAlta() As String
                Get
                    Return m_UsuarioAlta
                End Get
                Set(ByVal Value As String)
                    m_UsuarioAlta = Value
                End Set
            End Property

            Public Property FhaAlta() As DateTime
                Get
                    Return m_FhaAlta
                End Get
                Set(ByVal Value As DateTime)
                    m_FhaAlta = Value
                End Set
            End Property

            Public Property UsuarioMod() As String
                Get
                    Return m_UsuarioMod
                End Get
                Set(ByVal Value As String)
                    m_UsuarioMod = Value
                End Set
            End Property

            Public Property FhaMod() As DateTime
                Get
                    Return m_FhaMod
                End Get
                Set(ByVal Value As DateTime)
                    m_FhaMod = Value
                End Set
            End Property

        End Class

        ''' <summary>
        ''' Details holds one row; its ClavePerfil_ column, Clave_Perfil, is the same string
        ''' CLS_ProfileUser_INFO.Fields uses for its profile key.
        ''' </summary>
        Public Class Details
            Public Const IdDet_ As String = "id_det"
            Public Const ClavePerfil_ As String = "Clave_Perfil"
            Public Const Id_ As String = "Id"
            ''' <summary>
            ''' Two column names carry a 00 suffix their property names lack, IdPadre00 for IdPadre
            ''' and Opcion00 for Opcion, so column and property names cannot be assumed equal.
            ''' </summary>
            Public Const IdPadre_ As String = "IdPadre00"
            Public Const TipoDato_ As String = "TipoDato"
            Public Const Opcion_ As String = "Opcion00"
            Public Const ClaveDato_ As String = "Clave_Dato"
            Public Const Permiso_ As String = "permiso"

            ''' <summary>
            ''' Integer fields default to 0 and strings to Nothing, so an unset IdPadre or Permiso
            ''' reads as 0, the same as an explicit 0.
            ''' </summary>
            Private m_IdDet As Integer
            Private m_ClavePerfil As String
            Private m_Id As Integer
            Private m_IdPadre As Integer
            Private m_TipoDato As String
            Private m_Option As String
            Private m_ClaveDato As String
            Private m_Permiso As Integer
            Public Property IdDet() As Integer
                Get
                    Return m_IdDet
                End Get
                Set(ByVal Value As Integer)
                    m_IdDet = Value
                End Set
            End Property
            ''' <summary>
            ''' The property is spelled ClavePefil while its backing field is m_ClavePerfil and its
            ''' constant ClavePerfil_; name-based binding must use ClavePefil.
            ''' </summary>
            Public Property ClavePefil() As String
                Get
                    Return m_ClavePerfil
                End Get
                Set(ByVal Value As String)
                    m_ClavePerfil = Value
                End Set
            End Property
            Public Property Id() As Integer
                Get
                    Return m_Id
                End Get
                Set(ByVal Value As Integer)
                    m_Id = Value
                End Set
            End Property
            Public Property IdPadre() As Integer
                Get
                    Return m_IdPadre
                End Get
                Set(ByVal Value As Integer)
                    m_IdPadre = Value
                End Set
            End Property
            Public Property TipoDato() As String
                Get
                    Return m_TipoDato
                End Get
                Set(ByVal Value As String)
                    m_TipoDato = Value
                End Set
            End Property

            ''' <summary>
            ''' Opcion is stored in m_Option, so code searching the private fields for m_Opcion will
            ''' not find it.
            ''' </summary>
            Public Property Opcion() As String
                Get
                    Return m_Option
                End Get
                Set(ByVal Value As String)
                    m_Option = Value
                End Set
            End Property

            Public Property ClaveDato() As String
                Get
                    Return m_ClaveDato
                End Get
                Set(ByVal Value As String)
                    m_ClaveDato = Value
                End Set
            End Property

            Public Property Permiso() As Integer
                Get
                    Return m_Permiso
                End Get
                Set(ByVal Value As Integer)
                    m_Permiso = Value
                End Set
            End Property

        End Class
    End Class
End Namespace
