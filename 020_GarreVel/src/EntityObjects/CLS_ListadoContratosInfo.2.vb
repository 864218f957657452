' Holds a header record: name parts, a ClaveTrabajador key, and a Detalle list of
' CLS_ListadoContratosDETInfo rows. Its FieldNames uses the same property names as
' CLS_KardexIndCursosInfo (Nombre, ApellidoPaterno, ApellidoMaterno, ClaveTrabajador) but maps
' them to different columns. Because of that, one class's constants cannot stand in for the
' other's.
Namespace EntityObjects
    Public Class CLS_ListadoContratosInfo
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Nombre As String = "txt478"
            Public Const ApellidoPaterno As String = "txt479"
            Public Const ApellidoMaterno As String = "txt480"
            Public Const ClaveTrabajador As String = "cve237"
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
        Private _Nombre As String
        Public Property Nombre() As String
            Get
                Return _Nombre
            End Get
            Set(ByVal Value As String)
                _Nombre = Value
            End Set
        End Property
        Private _ApellidoPaterno As String
        Public Property ApellidoPaterno() As String
            Get
                Return _ApellidoPaterno
            End Get
            Set(ByVal Value As String)
                _ApellidoPaterno = Value
            End Set
        End Property
        Private _ApellidoMaterno As String
        Public Property ApellidoMaterno() As String
            Get
                Return _ApellidoMaterno
            End Get
            Set(ByVal Value As String)
                _ApellidoMaterno = Value
            End Set
        End Property
        Private _ClaveTrabajador As String
        Public Property ClaveTrabajador() As String
            Get
                Return _ClaveTrabajador
            End Get
            Set(ByVal Value As String)
                _ClaveTrabajador = Value
            End Set
        End Property
        ''' <summary>
        ''' Detalle is Nothing on a new object, so a list must be assigned before rows are added.
        ''' The setter stores the caller's reference, not a copy.
        ''' </summary>
        Private _Detalle As List(Of CLS_ListadoContratosDETInfo)
        Public Property Detalle() As List(Of CLS_ListadoContratosDETInfo)
            Get
                Return _Detalle
            End Get
            Set(ByVal Value As List(Of CLS_ListadoContratosDETInfo))
                _Detalle = Value
            End Set
        End Property
    End Class
End Namespace
