' Reportes tipados que el código de esta parte crea (New X, o el CreateReport de un Cached*):
' cada uno es la clase que el diseñador de Crystal Reports genera sobre su X.rpt, reducida a lo que el
' código usa (ResourceName y FullResourceName). El sustituto de Crystal Reports (stubs/CrystalDecisions) no lee el
' diseño, así que no se incrusta ningún .rpt; exportar escribe el nombre, los parámetros, la fórmula y las filas.

Public Class CARTA_PRORROGA_INFONAVIT
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    ''' <summary>
    ''' Overrides the ReportClass property, so code holding any of these reports through the base
    ''' type reads this fixed name.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            ' The class name followed by .rpt, the pattern every class in this file follows.
            Return "CARTA_PRORROGA_INFONAVIT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Always the prefix JALTETIX.ZALBENO.JALTETIX followed by ResourceName; when a class or its
    ''' .rpt name changes, both strings have to change together or the two properties stop naming
    ''' the same report.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "JALTETIX.ZALBENO.JALTETIX.CARTA_PRORROGA_INFONAVIT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Same shape as the class above; only the two returned strings differ.
''' </summary>
Public Class CARTABANCO_SI_ELECTOR
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "CARTABANCO_SI_ELECTOR.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' The setter ignores its value, so reading this property after an assignment still
            ' gives this literal.
            Return "JALTETIX.ZALBENO.JALTETIX.CARTABANCO_SI_ELECTOR.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Adds no members of its own; everything else a caller uses on this report comes from ReportClass.
''' </summary>
Public Class CARTABIENVENIDA
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "CARTABIENVENIDA.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' Repeats ResourceName exactly after the prefix, joined with a dot.
            Return "JALTETIX.ZALBENO.JALTETIX.CARTABIENVENIDA.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Creating it with New gives a report whose two names are fixed at compile time; nothing in the
''' class reads a file or a setting.
''' </summary>
Public Class CARTAGASTOS_MEDICOSMAYORES
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "CARTAGASTOS_MEDICOSMAYORES.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "JALTETIX.ZALBENO.JALTETIX.CARTAGASTOS_MEDICOSMAYORES.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Same pair of overrides as the other classes: a fixed file name and the same name under the
''' JALTETIX.ZALBENO.JALTETIX prefix.
''' </summary>
Public Class CARTAINFONAVIT
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "CARTAINFONAVIT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "JALTETIX.ZALBENO.JALTETIX.CARTAINFONAVIT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class CARTARECOMENDACION
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "CARTARECOMENDACION.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "JALTETIX.ZALBENO.JALTETIX.CARTARECOMENDACION.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Renaming this class does not rename its report, because both properties return literals rather
''' than deriving them from the type name.
''' </summary>
Public Class CONSTANCIA_GUARDERIA
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "CONSTANCIA_GUARDERIA.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "JALTETIX.ZALBENO.JALTETIX.CONSTANCIA_GUARDERIA.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' The file name keeps the class name as it stands, plural and underscores included.
''' </summary>
Public Class CONSTANCIAS_DE_INGRESOS
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "CONSTANCIAS_DE_INGRESOS.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "JALTETIX.ZALBENO.JALTETIX.CONSTANCIAS_DE_INGRESOS.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class INVITACION_CURSO_INDUCCION
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "INVITACION_CURSO_INDUCCION.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "JALTETIX.ZALBENO.JALTETIX.INVITACION_CURSO_INDUCCION.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' The file name keeps the class name as it stands, the _R ending included.
''' </summary>
Public Class NR8F0010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR8F0010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "JALTETIX.ZALBENO.JALTETIX.NR8F0010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' The last report class here, built on the same two literals as the rest.
''' </summary>
Public Class RPT_RENUNCIAVOLUNTARIA_FLAMENCO
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "RPT_RENUNCIAVOLUNTARIA_FLAMENCO.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' Kept in step with ResourceName above, like every FullResourceName in this file.
            Return "JALTETIX.ZALBENO.JALTETIX.RPT_RENUNCIAVOLUNTARIA_FLAMENCO.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class
