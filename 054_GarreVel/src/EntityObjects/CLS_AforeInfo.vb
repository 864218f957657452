' Holds an Afore record's id, bank name and key in private fields behind plain properties, with
' FieldNames giving each property's column name.
Namespace EntityObjects
Public Class CLS_AforeInfo

#Region "Atributos Privados"
    ''' <summary>
    ''' Each field is read and written only through its matching public property, which adds no
    ''' checks.
    ''' </summary>
    Private _Id As Integer
    Private _Banco As String
    Private _Clave As String
#End Region

#Region "Propiedades Publicas"
    Public Property Id As Integer
        Get
            Return _Id
        End Get
        Set(value As Integer)
            _Id = value
        End Set
    End Property
    Public Property Banco As String
        Get
            Return _Banco
        End Get
        Set(value As String)
            _Banco = Value
        End Set
    End Property
    Public Property Clave As String
        Get
            Return _Clave
        End Get
        Set(value As String)
            _Clave = Value
        End Set
    End Property
#End Region

#Region "Nombrado de Capos para Operaciones"
    ''' <summary>
    ''' Id maps to Num_Doc, as in the other entity classes, while Banco and Clave use coded column
    ''' names.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Banco As String = "txt118"
        Public Const Clave As String = "cve113"
    End Class
#End Region

#Region "Constructores"

#End Region

End Class
End Namespace
