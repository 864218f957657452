' Holds one record of per-worker clock settings as plain mutable properties. Each property is
' backed by a private field and has no validation. The nested FieldNames class pairs each property
' with the string key that names its value outside the object. Code that fills or reads the record
' is expected to use FieldNames constants as keys and assign the matching property. Nothing ties
' the two together at run time, so renaming one side does not update the other.
Namespace ZALBENO.EntityObjects
    Public Class CLS_RelojInfo

        ''' <summary>
        ''' Id starts at 0 until set and is the only numeric member. Its FieldNames entry is Num_Doc
        ''' rather than a numbered key like the others.
        ''' </summary>
        Private _Id As Integer
        Public Property Id() As Integer
            Get
                Return _Id
            End Get
            Set(ByVal value As Integer)
                _Id = value
            End Set
        End Property

        Private _JefeDelTrabajador As String
        Public Property JefeDelTrabajador() As String
            Get
                Return _JefeDelTrabajador
            End Get
            Set(ByVal value As String)
                _JefeDelTrabajador = value
            End Set
        End Property

        ''' <summary>
        ''' The settings from here on are kept as String, not Boolean, so the setter accepts any
        ''' text or Nothing and leaves interpreting the value to callers.
        ''' </summary>
        Private _PermitirChecar As String
        Public Property PermitirChecar() As String
            Get
                Return _PermitirChecar
            End Get
            Set(ByVal value As String)
                _PermitirChecar = value
            End Set
        End Property

        Private _RequiereChecar As String
        Public Property RequiereChecar() As String
            Get
                Return _RequiereChecar
            End Get
            Set(ByVal value As String)
                _RequiereChecar = value
            End Set
        End Property

        Private _PagoHorasExtras As String
        Public Property PagoHorasExtras() As String
            Get
                Return _PagoHorasExtras
            End Get
            Set(ByVal value As String)
                _PagoHorasExtras = value
            End Set
        End Property

        Private _HorarioFlexible As String
        Public Property HorarioFlexible() As String
            Get
                Return _HorarioFlexible
            End Get
            Set(ByVal value As String)
                _HorarioFlexible = value
            End Set
        End Property

        Private _PrimaDominical As String
        Public Property PrimaDominical() As String
            Get
                Return _PrimaDominical
            End Get
            Set(ByVal value As String)
                _PrimaDominical = value
            End Set
        End Property

        Private _FestivosTrabajados As String
        Public Property FestivosTrabajados() As String
            Get
                Return _FestivosTrabajados
            End Get
            Set(ByVal value As String)
                _FestivosTrabajados = value
            End Set
        End Property

        ''' <summary>
        ''' These constants are compile-time strings, so changing one changes the key every caller
        ''' uses with no other code change.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const JefeDelTrabajador As String = "txt161"
            Public Const PermitirChecar As String = "cve122"
            Public Const RequiereChecar As String = "cve123"
            Public Const PagoHorasExtras As String = "cve124"
            Public Const HorarioFlexible As String = "cve125"
            Public Const PrimaDominical As String = "cve126"
            Public Const FestivosTrabajados As String = "cve127"
        End Class

    End Class

End Namespace
