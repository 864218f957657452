' Holds the header of a record: name fields, a ClaveTrabajador key, and a Detalle list of
' CLS_KardexIndCursosDETInfo rows. Only the scalar columns appear in FieldNames, and their Id
' column name "Num_Doc" is the same one the detail class uses. Every property simply stores the
' value it is given.
Namespace EntityObjects
    Public Class CLS_KardexIndCursosInfo
        ''' <summary>
        ''' FieldNames has no entry for Detalle, because the list is not a column of this entity.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const ApellidoPaterno As String = "txt405"
            Public Const ApellidoMaterno As String = "txt406"
            Public Const Nombre As String = "txt407"
            Public Const ClaveTrabajador As String = "cve218"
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
        Private _Nombre As String
        Public Property Nombre() As String
            Get
                Return _Nombre
            End Get
            Set(ByVal Value As String)
                _Nombre = Value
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
        ''' Detalle has no initializer, so it is Nothing on a new object, and a list must be
        ''' assigned before any rows are added. The setter keeps the caller's list reference, so
        ''' later changes to that list show through this property.
        ''' </summary>
        Private _Detalle As List(Of CLS_KardexIndCursosDETInfo)
        Public Property Detalle() As List(Of CLS_KardexIndCursosDETInfo)
            Get
                Return _Detalle
            End Get
            Set(ByVal Value As List(Of CLS_KardexIndCursosDETInfo))
                _Detalle = Value
            End Set
        End Property
    End Class
End Namespace
