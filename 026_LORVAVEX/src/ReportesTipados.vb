' Reportes tipados que el código de esta parte crea (New X, o el CreateReport de un Cached*):
' cada uno es la clase que el diseñador de Crystal Reports genera sobre su X.rpt, reducida a lo que el
' código usa (ResourceName y FullResourceName). El sustituto de Crystal Reports (stubs/CrystalDecisions) no lee el
' diseño, así que no se incrusta ningún .rpt; exportar escribe el nombre, los parámetros, la fórmula y las filas.

Public Class NC620010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    ''' <summary>
    ''' Fixed name built as the class name plus ".rpt", the pattern every class in this file
    ''' follows. The Get never reads any stored state.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "NC620010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Reads back unchanged after any assignment, because the setter below keeps nothing; callers
    ''' can only read this value.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            ' Full name = "LORVAVEX." + the ResourceName value, so "NC620010_R.rpt" becomes
            ' "LORVAVEX.NC620010_R.rpt". Renaming one string without the other breaks that match.
            Return "LORVAVEX.NC620010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NC620010_R_OBBEREN
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' The class name NC620010_R_OBBEREN plus ".rpt". The suffix after NC620010_R keeps
            ' this name distinct from that of NC620010_R above.
            Return "NC620010_R_OBBEREN.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' Same prefix rule: "LORVAVEX." followed by the exact string that ResourceName
            ' returns.
            Return "LORVAVEX.NC620010_R_OBBEREN.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NC620012_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' Constant per class: every NC620012_R instance reports the same name, and assigning a
            ' new one has no effect.
            Return "NC620012_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' Prefixed form of "NC620012_R.rpt"; the prefix is identical across all classes in
            ' this file.
            Return "LORVAVEX.NC620012_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NC620013_R_HYATTRM
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' Matches the class name including its _HYATTRM suffix, then ".rpt".
            Return "NC620013_R_HYATTRM.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' "LORVAVEX." + "NC620013_R_HYATTRM.rpt"; the two getters of a class must stay
            ' consistent with each other.
            Return "LORVAVEX.NC620013_R_HYATTRM.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NC620026_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NC620026_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Like the other FullResourceName properties, it ignores writes and returns the prefixed name
    ''' of NC620026_R.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NC620026_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NC620027_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NC620027_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' The Set discards the value, so a read after a write still gives "LORVAVEX.NC620027_R.rpt".
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NC620027_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NC620028_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' "NC620028_R.rpt", derived from the class name in the same way as its neighbours.
            Return "NC620028_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NC620028_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NC620030_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NC620030_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' The two names differ only by the leading "LORVAVEX.", here for NC620030_R.
            Return "LORVAVEX.NC620030_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NC620031_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NC620031_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' Prefixed counterpart of "NC620031_R.rpt", with the same empty setter.
            Return "LORVAVEX.NC620031_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NC62A024_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' The code contains a letter, as in NC62A024_R; the string copies the class name
            ' exactly, letter included, and appends ".rpt".
            Return "NC62A024_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NC62A024_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class reciboESTOriginalFiniquitos
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' Unlike the NC-coded classes, this name is mixed case. It still equals the class name
            ' plus ".rpt", with case preserved.
            Return "reciboESTOriginalFiniquitos.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' Full name for reciboESTOriginalFiniquitos, the last class in this file, built with
            ' the same "LORVAVEX." prefix.
            Return "LORVAVEX.reciboESTOriginalFiniquitos.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class
