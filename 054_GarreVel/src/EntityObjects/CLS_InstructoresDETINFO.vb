' Holds one instructor detail row as plain string properties and an Integer Id, each paired by
' name with a column constant in the nested FieldNames class.
Namespace EntityObjects
''' <summary>
''' A detail row for an instructor. Its properties keep the raw column names.
''' </summary>
Public Class CLS_InstructoresDETInfo
    Public Sub New()
    End Sub

    Public Class FieldNames
        ' Campos Generales 
        Public Const Id As String = "Num_Doc"
        ' Diferentes Campos
        Public Const txt45 As String = "txt45"
        Public Const cve54 As String = "cve54"
        ''' <summary>
        ''' In this class, Descripcion and Clave map to the detail's own columns txt450 and cve229,
        ''' not to the parent's txt45 and cve54.
        ''' </summary>
        Public Const Descripcion As String = "txt450"
        Public Const Clave As String = "cve229"
    End Class

    Private _Id As Integer
    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal Value As Integer)
            _Id = Value
        End Set
    End Property

    Private _txt45 As String
    Public Property txt45() As String
        Get
            Return _txt45
        End Get
        Set(ByVal Value As String)
            _txt45 = Value
        End Set
    End Property


    Private _cve54 As String
    Public Property cve54() As String
        Get
            Return _cve54
        End Get
        Set(ByVal Value As String)
            _cve54 = Value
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

End Class
End Namespace
