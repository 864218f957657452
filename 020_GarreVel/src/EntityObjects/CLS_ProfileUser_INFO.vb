' Holds a user key tied to a profile key, with creation and modification user/date pairs and two
' Req strings. All members sit in the nested Fields class, which mixes Const column names ending
' in an underscore with private backing fields behind plain get/set properties; the outer class
' adds nothing. The constants are shared, so they are read through the type, while each Fields
' instance carries one row's values.
Namespace EntityObjects
    Public Class CLS_ProfileUser_INFO
        Public Class Fields
            ''' <summary>
            ''' Constant names do not always match property names letter for letter, e.g.
            ''' Claveusuario_ for ClaveUsuario and ClavePefil_ for ClavePerfil, so mapping between
            ''' them must be written out rather than derived by string matching.
            ''' </summary>
            Public Const Claveusuario_ As String = "Clave_usuario"
            Public Const Nombre_ As String = ""
            Public Const ClavePefil_ As String = "Clave_Perfil"
            Public Const UsuarioAlta_ As String = "UsuarioALta"
            Public Const FhaAlta_ As String = "FhaAlta"
            Public Const UsuarioMod_ As String = "UsuarioMod"
            Public Const FhaMod_ As String = "FhaMod"
            Public Const ReqAcceso_ As String = "Req_Acceso"
            Public Const ReqModificar_ As String = "REq_Modificar"

            ''' <summary>
            ''' Until set, string fields hold Nothing and the two DateTime fields hold
            ''' DateTime.MinValue.
            ''' </summary>
            Private m_claveUsuario As String
            Private m_Nombre As String
            Private m_ClavePerfil As String
            Private m_UsuarioAlta As String
            Private m_FhaAlta As DateTime
            Private m_UsuarioMod As String
            Private m_FhaMod As DateTime
            Private m_ReqAcceso As String
            Private m_ReqModificar As String

            ''' <summary>
            ''' Properties store and return values unchanged, with no checks, so Nothing or empty
            ''' strings pass straight through.
            ''' </summary>
            Public Property ClaveUsuario() As String
                Get
                    Return m_claveUsuario
                End Get
                Set(ByVal Value As String)
                    m_claveUsuario = Value
                End Set
            End Property
            Public Property Nombre() As String
                Get
                    Return m_Nombre
                End Get
                Set(ByVal Value As String)
                    m_Nombre = Value
                End Set
            End Property

            Public Property ClavePerfil() As String
                Get
                    Return m_ClavePerfil
                End Get
                Set(ByVal Value As String)
                    m_ClavePerfil = Value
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


            ''' <summary>
            ''' Binding by name must use UsurioMod as spelled; it matches neither the backing field
            ''' m_UsuarioMod nor the constant UsuarioMod_.
            ''' </summary>
            Public Property UsurioMod() As String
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


            ''' <summary>
            ''' Likewise ReqAcesso differs from both m_ReqAcceso and ReqAcceso_.
            ''' </summary>
            Public Property ReqAcesso() As String
                Get
                    Return m_ReqAcceso
                End Get
                Set(ByVal Value As String)
                    m_ReqAcceso = Value
                End Set
            End Property

            Public Property ReqModificar() As String
                Get
                    Return m_ReqModificar
                End Get
                Set(ByVal Value As String)
                    m_ReqModificar = Value
                End Set
            End Property

        End Class
    End Class
End Namespace
