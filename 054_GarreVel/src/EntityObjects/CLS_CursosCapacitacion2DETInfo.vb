' Holds a row of two String values, Departamentos and Puesto. Unlike the other classes here it has
' no Id, so FieldNames holds only their two cve keys.
Namespace EntityObjects
Public Class CLS_CursosCapacitacion2DETInfo

    Private _Departamentos As String
    ''' <summary>
    ''' Both strings start as Nothing until they are set.
    ''' </summary>
    Private _Puesto As String

    Public Property Departamentos As String
        Get
            Return _Departamentos 
        End Get
        Set(ByVal value As String)
            _Departamentos = value
        End Set
    End Property

    Public Property Puesto As String
        Get
            Return _Puesto 
        End Get
        Set(ByVal value As String)
            _Puesto = value
        End Set
    End Property

    Public Class FieldNames

        Public Const Departamentos As String = "cve47"
        Public Const Puesto As String = "cve48"

    End Class

End Class
End Namespace
