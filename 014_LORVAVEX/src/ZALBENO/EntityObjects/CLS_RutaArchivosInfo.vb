' Holds five String settings plus an integer Id, and the nested FieldNames class names the
' external key for each. The namespace is spelled Zalbeno here, but Visual Basic names are
' case-insensitive, so the class lands in the same namespace as the ZALBENO-spelled classes.
Namespace Zalbeno.EntityObjects
    Public Class CLS_RutaArchivosInfo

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
        ''' Each setting is stored exactly as assigned, with no trimming or checks, and reads back
        ''' as Nothing until set.
        ''' </summary>
        Private _RutadeDatos As String
        Public Property RutadeDatos() As String
            Get
                Return _RutadeDatos
            End Get
            Set(ByVal value As String)
                _RutadeDatos = value
            End Set
        End Property

        Private _RutadeRespaldos As String
        Public Property RutadeRespaldos() As String
            Get
                Return _RutadeRespaldos
            End Get
            Set(ByVal value As String)
                _RutadeRespaldos = value
            End Set
        End Property

        Private _RutadeFotografias As String
        Public Property RutadeFotografias() As String
            Get
                Return _RutadeFotografias
            End Get
            Set(ByVal value As String)
                _RutadeFotografias = value
            End Set
        End Property

        Private _RutadeReportes As String
        Public Property RutadeReportes() As String
            Get
                Return _RutadeReportes
            End Get
            Set(ByVal value As String)
                _RutadeReportes = value
            End Set
        End Property

        Private _SalidaReportes As String
        Public Property SalidaReportes() As String
            Get
                Return _SalidaReportes
            End Get
            Set(ByVal value As String)
                _SalidaReportes = value
            End Set
        End Property

        ''' <summary>
        ''' Id maps to Num_Doc, and the settings map to txt220 through txt224 in property order.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const RutadeDatos As String = "txt220"
            Public Const RutadeRespaldos As String = "txt221"
            Public Const RutadeFotografias As String = "txt222"
            Public Const RutadeReportes As String = "txt223"
            Public Const SalidaReportes As String = "txt224"
        End Class

    End Class

End Namespace
