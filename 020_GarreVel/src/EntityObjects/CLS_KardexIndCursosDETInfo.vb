' Holds one row of the Detalle list kept by CLS_KardexIndCursosInfo. It is a plain mutable object:
' each property reads and writes a private backing field with no validation or conversion, so a
' caller reads back exactly what it set. The nested FieldNames class gives the stored column name
' for each property, and Id uses the same "Num_Doc" name as the header class.
Namespace EntityObjects
    Public Class CLS_KardexIndCursosDETInfo
        ''' <summary>
        ''' The column names are Const, so each assembly that uses them embeds the literal text, and
        ''' changing a value means rebuilding those assemblies. In this class the prefix follows the
        ''' property type: the fha column backs the Date property, num backs the Double, and txt and
        ''' cve back Strings.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Estado As String = "txt408"
            Public Const Descripcion As String = "txt409"
            Public Const Fecha1 As String = "fha410"
            Public Const Aprobado As String = "txt411"
            Public Const Nota As String = "txt412"
            Public Const ClaveCurso As String = "cve219"
            Public Const Calificacion As String = "num218"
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
        Private _Estado As String
        Public Property Estado() As String
            Get
                Return _Estado
            End Get
            Set(ByVal Value As String)
                _Estado = Value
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
        ''' Fecha1 is a value type, so an unset Fecha1 reads as Date.MinValue, never Nothing. Code
        ''' that must tell a missing date apart has to compare against that value.
        ''' </summary>
        Private _Fecha1 As Date
        Public Property Fecha1() As Date
            Get
                Return _Fecha1
            End Get
            Set(ByVal Value As Date)
                _Fecha1 = Value
            End Set
        End Property
        Private _Aprobado As String
        Public Property Aprobado() As String
            Get
                Return _Aprobado
            End Get
            Set(ByVal Value As String)
                _Aprobado = Value
            End Set
        End Property
        Private _Nota As String
        Public Property Nota() As String
            Get
                Return _Nota
            End Get
            Set(ByVal Value As String)
                _Nota = Value
            End Set
        End Property
        Private _ClaveCurso As String
        Public Property ClaveCurso() As String
            Get
                Return _ClaveCurso
            End Get
            Set(ByVal Value As String)
                _ClaveCurso = Value
            End Set
        End Property
        ''' <summary>
        ''' As a Double, an unset Calificacion reads as 0, which looks the same as a real zero.
        ''' </summary>
        Private _Calificacion As Double
        Public Property Calificacion() As Double
            Get
                Return _Calificacion
            End Get
            Set(ByVal Value As Double)
                _Calificacion = Value
            End Set
        End Property
    End Class
End Namespace
