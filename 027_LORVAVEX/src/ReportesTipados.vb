' Reportes tipados que el código de esta parte crea (New X, o el CreateReport de un Cached*):
' cada uno es la clase que el diseñador de Crystal Reports genera sobre su X.rpt, reducida a lo que el
' código usa (ResourceName y FullResourceName). El sustituto de Crystal Reports (stubs/CrystalDecisions) no lee el
' diseño, así que no se incrusta ningún .rpt; exportar escribe el nombre, los parámetros, la fórmula y las filas.

Public Class NC160010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    ''' <summary>
    ''' Returns "NC160010_R.rpt", the class name plus ".rpt", the pattern every class in this file
    ''' follows.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "NC160010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Any value assigned to this property is dropped by the empty setter, so reads always give the
    ''' prefixed constant.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            ' "LORVAVEX." + "NC160010_R.rpt" from ResourceName; change the two strings together if
            ' the class is renamed.
            Return "LORVAVEX.NC160010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NC170010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    ''' <summary>
    ''' Constant across instances: every NC170010_R reports the same short name, whatever has been
    ''' assigned to it.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "NC170010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' Prefixed form of "NC170010_R.rpt"; the prefix is the same in every class of this
            ' file.
            Return "LORVAVEX.NC170010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NC180010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' NC180010_R, NC180020_R and NC180030_R differ only in one digit; each string must
            ' match its own class, not a neighbour's.
            Return "NC180010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' Writes are ignored here, as in ResourceName, so the two names of a class cannot
            ' drift apart at run time.
            Return "LORVAVEX.NC180010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NC180020_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' Short name of NC180020_R, which also forms the tail of its FullResourceName.
            Return "NC180020_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' "LORVAVEX.NC180020_R.rpt": the prefix joined to the short name above, with nothing
            ' between them beyond the dot.
            Return "LORVAVEX.NC180020_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NC180030_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' Same pattern for NC180030_R: the class name plus ".rpt".
            Return "NC180030_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NC180030_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NC190010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' Fixed string for NC190010_R. The Get reads no field, so nothing set on the instance
            ' can alter it.
            Return "NC190010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' Prefixed NC190010_R name, consistent with the getter just above.
            Return "LORVAVEX.NC190010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NC200010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' "NC200010_R.rpt" follows the class name exactly, including the underscore before R.
            Return "NC200010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' "LORVAVEX." + "NC200010_R.rpt"; a rename of NC200010_R needs this literal and the
            ' one above changed together.
            Return "LORVAVEX.NC200010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NC210010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' Returns the constant for NC210010_R; assignments through the setter have no effect
            ' on it.
            Return "NC210010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NC210010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NC220010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NC220010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' Built by putting "LORVAVEX." in front of "NC220010_R.rpt".
            Return "LORVAVEX.NC220010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NC230010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' NC230010_R plus ".rpt". Every Get in this file returns a string literal, never a
            ' computed value.
            Return "NC230010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NC230010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NC240010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NC240010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' Full name for NC240010_R: again the prefix plus the short name.
            Return "LORVAVEX.NC240010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NC250010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' The class name NC250010_R with the ".rpt" extension appended.
            Return "NC250010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NC250010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NC260010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NC260010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' Prefixed counterpart of "NC260010_R.rpt"; a read after any write still yields this
            ' string.
            Return "LORVAVEX.NC260010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NC270010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' Short name of NC270010_R, matching its class name character for character.
            Return "NC270010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NC270010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NC280010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NC280010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' "LORVAVEX." + "NC280010_R.rpt", the same construction used by every FullResourceName
            ' in this file.
            Return "LORVAVEX.NC280010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NC290010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' Fixed short name for NC290010_R; the empty setter leaves it unchangeable from
            ' outside.
            Return "NC290010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NC290010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NC300010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NC300010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' Full name of NC300010_R, the prefixed form of its ResourceName.
            Return "LORVAVEX.NC300010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NC320010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' NC320010_R plus ".rpt", built like its neighbours.
            Return "NC320010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NC320010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class Trabincurso_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' A mixed-case name, unlike the NC-coded classes. The string still equals the class
            ' name Trabincurso_R plus ".rpt", with case preserved.
            Return "Trabincurso_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' Prefixed name of Trabincurso_R, the last class in this file; its setter, like all
            ' the others here, keeps nothing.
            Return "LORVAVEX.Trabincurso_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class
