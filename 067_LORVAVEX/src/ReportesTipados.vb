' Reportes tipados que el código de esta parte crea (New X, o el CreateReport de un Cached*):
' cada uno es la clase que el diseñador de Crystal Reports genera sobre su X.rpt, reducida a lo que el
' código usa (ResourceName y FullResourceName). El sustituto de Crystal Reports (stubs/CrystalDecisions) no lee el
' diseño, así que no se incrusta ningún .rpt; exportar escribe el nombre, los parámetros, la fórmula y las filas.

Public Class NR110010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    ''' <summary>
    ''' Returns the report's file name as a fixed literal, the class name plus ".rpt"; the setter
    ''' discards whatever is assigned, so a read after a set still yields "NR110010_R.rpt".
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "NR110010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Qualified form of ResourceName: the "LORVAVEX." prefix joined to the same file name, so
    ''' "NR110010_R.rpt" becomes "LORVAVEX.NR110010_R.rpt"; neither literal is derived from the
    ''' other, so renaming a report means editing both.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR110010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Same shape as NR110010_R: every report class in this file overrides only these two name
''' properties, so adding a report means copying one class and changing its name in three places,
''' the class itself and both literals.
''' </summary>
Public Class NR710011_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' The file name repeats the class name exactly, here "NR710011" with the "_R" suffix.
            Return "NR710011_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Must stay equal to "LORVAVEX." followed by ResourceName's value; a typo in either literal
    ''' makes the two names disagree without any error at build time.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR710011_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NR790011_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    ''' <summary>
    ''' Fixed name as in the other classes; assigning ResourceName never changes which report this
    ''' class names.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "NR790011_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Qualified name built the same way: "LORVAVEX." plus "NR790011_R.rpt".
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR790011_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Here the class and both literals carry the "_R2" suffix, so the expected file is
''' "NR850015_R2.rpt", not "NR850015_R.rpt".
''' </summary>
Public Class NR850015_R2
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR850015_R2.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' The "_R2" suffix must also appear in the qualified name, giving
            ' "LORVAVEX.NR850015_R2.rpt".
            Return "LORVAVEX.NR850015_R2.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NR850016_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' Only the "_R" suffix here, unlike NR850015_R2 above.
            Return "NR850016_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR850016_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NR890010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' Fixed literal; the Set accessor exists only because the property is overridden as
            ' read-write, and it keeps no value.
            Return "NR890010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR890010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NR950010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' Returns "NR950010_R.rpt" on every read, whatever was assigned before.
            Return "NR950010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR950010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NR970010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR970010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' Qualified name: "LORVAVEX." plus "NR970010_R.rpt".
            Return "LORVAVEX.NR970010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NR980012_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' NR980012_R and NR98A012_R below differ by one character ("0" against "A"); each
            ' literal must keep its own character or both classes would return the same file name.
            Return "NR980012_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR980012_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NR98A012_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' The "A" in "NR98A012_R.rpt" is what separates this report's name from NR980012_R's.
            Return "NR98A012_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR98A012_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NR9J0013_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' Fixed name for the NR9J0013 report, built the same way as the others.
            Return "NR9J0013_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR9J0013_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NR9Q0010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' Fixed literal that follows the class name, here "NR9Q0010".
            Return "NR9Q0010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR9Q0010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NR9S0011_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' The "NR9S0011" digits in the literal match the class name, like every report class
            ' in this file.
            Return "NR9S0011_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR9S0011_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NR9V1010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' Returns "NR9V1010_R.rpt" regardless of any earlier Set.
            Return "NR9V1010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR9V1010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NR9Z0010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' Fixed name; as with the other classes, nothing here checks that the file exists.
            Return "NR9Z0010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR9Z0010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class NR7A0010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' Last report class; it follows the same pattern, with the name "NR7A0010_R.rpt".
            Return "NR7A0010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' Qualified name "LORVAVEX.NR7A0010_R.rpt", kept in step with ResourceName by hand.
            Return "LORVAVEX.NR7A0010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class
