' Holds one company's identifying data and the details used to reach its database, as a plain bag
' of values with no behavior. Each property reads and writes only its own private field, with no
' validation, trimming or cross-checks, so every value comes back exactly as assigned and nothing
' is shared between instances.
Namespace Entities
    ''' <summary>
    ''' Company record holding its key, database name and connection string. Numbers start at 0 and
    ''' strings at empty text, never Nothing.
    ''' </summary>
    Public Class HandCompanyEntityObject

#Region "Declarations"
        Private _ID As Integer = 0
        Private _ClaveEmpresa As String = String.Empty
        Private _Rfc As String = String.Empty
        Private _Database As String = String.Empty
        ''' <summary>
        ''' ConnectionString is not built from Database or any other field, so changing Database
        ''' leaves the stored connection string unchanged, and both must be set together to stay in
        ''' step.
        ''' </summary>
        Private _ConnectionString As String = String.Empty
        ''' <summary>
        ''' Longitud and Prefijo have no range check, so any integer, including zero or a negative,
        ''' is stored as given.
        ''' </summary>
        Private _longitud As Integer = 0
        Private _prefijo As Integer = 0
#End Region

#Region "Properties"

        Public Property Id() As Integer
            Get
                Return _ID
            End Get
            Set(ByVal value As Integer)
                _ID = value
            End Set
        End Property

        Public Property ClaveEmpresa() As String
            Get
                Return _ClaveEmpresa
            End Get
            Set(ByVal value As String)
                ' The setter keeps the reference as given, so assigning Nothing here replaces the
                ' empty-text default.
                _ClaveEmpresa = value
            End Set
        End Property

        Public Property Rfc() As String
            Get
                Return _Rfc
            End Get
            Set(ByVal value As String)
                _Rfc = value
            End Set
        End Property

        Public Property Database() As String
            Get
                Return _Database
            End Get
            Set(ByVal value As String)
                _Database = value
            End Set
        End Property

        Public Property ConnectionString() As String
            Get
                Return _ConnectionString
            End Get
            Set(ByVal value As String)
                _ConnectionString = value
            End Set
        End Property

        Public Property Longitud() As Integer
            Get
                Return _longitud
            End Get
            Set(ByVal value As Integer)
                _longitud = value
            End Set
        End Property

        Public Property Prefijo() As Integer
            Get
                Return _prefijo
            End Get
            Set(ByVal value As Integer)
                _prefijo = value
            End Set
        End Property
#End Region

    End Class
End Namespace
