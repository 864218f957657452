' Reportes tipados que el código de esta parte crea (New X, o el CreateReport de un Cached*):
' cada uno es la clase que el diseñador de Crystal Reports genera sobre su X.rpt, reducida a lo que el
' código usa (ResourceName y FullResourceName). El sustituto de Crystal Reports (stubs/CrystalDecisions) no lee el
' diseño, así que no se incrusta ningún .rpt; exportar escribe el nombre, los parámetros, la fórmula y las filas.

Public Class Carta_Guarderia
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    ''' <summary>
    ''' The getter returns a constant, and the setter discards the assigned value, so assigning
    ''' ResourceName from outside has no effect.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "Carta_Guarderia.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' The full name is the resource name behind the REP_LORVADEX.ZALBENO.REP_LORVADEX prefix. If
    ''' one of the two strings changes without the other, they name different files.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_LORVADEX.ZALBENO.REP_LORVADEX.Carta_Guarderia.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Carta_Recomendacion_1 and Carta_Recomendacion_2 are separate classes. The numeric suffix is part
''' of the class name, the .rpt name and the full name, so each maps to its own report.
''' </summary>
Public Class Carta_Recomendacion_1
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "Carta_Recomendacion_1.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' This uses the same prefix as the other classes in this file; only the last segment changes
    ''' from class to class.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_LORVADEX.ZALBENO.REP_LORVADEX.Carta_Recomendacion_1.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class Carta_Recomendacion_2
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    ''' <summary>
    ''' Like every property here, this setter ignores its value, so the next read returns the
    ''' constant again.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "Carta_Recomendacion_2.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_LORVADEX.ZALBENO.REP_LORVADEX.Carta_Recomendacion_2.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' The class name, the .rpt name and the last segment of the full name are the same text, so
''' renaming one class means changing all three.
''' </summary>
Public Class Constancia_de_Sueldos
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "Constancia_de_Sueldos.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' The prefix is repeated literally in each class. Moving the reports under another prefix
    ''' means editing every FullResourceName getter in this file.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_LORVADEX.ZALBENO.REP_LORVADEX.Constancia_de_Sueldos.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Constancia_de_Trabajo_1 and Constancia_de_Trabajo_2 are also separate classes; each suffix picks
''' its own .rpt name.
''' </summary>
Public Class Constancia_de_Trabajo_1
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "Constancia_de_Trabajo_1.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_LORVADEX.ZALBENO.REP_LORVADEX.Constancia_de_Trabajo_1.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class Constancia_de_Trabajo_2
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "Constancia_de_Trabajo_2.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_LORVADEX.ZALBENO.REP_LORVADEX.Constancia_de_Trabajo_2.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' This class follows the same pattern: only ResourceName and FullResourceName are overridden, and
''' everything else comes from ReportClass.
''' </summary>
Public Class Constancia_Infonavit
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "Constancia_Infonavit.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Assigning FullResourceName has no effect; every read returns this constant.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_LORVADEX.ZALBENO.REP_LORVADEX.Constancia_Infonavit.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Only these two names are overridden here, so any parameters or data come from whatever code uses
''' the report, not from this class.
''' </summary>
Public Class Evaluacion
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "Evaluacion.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_LORVADEX.ZALBENO.REP_LORVADEX.Evaluacion.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Paquete_Baja follows the same pattern of a bare file name plus the prefixed full name.
''' </summary>
Public Class Paquete_Baja
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "Paquete_Baja.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_LORVADEX.ZALBENO.REP_LORVADEX.Paquete_Baja.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' The underscores in the class name carry over unchanged into both resource names.
''' </summary>
Public Class Solicitud_Practicas_Internas
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "Solicitud_Practicas_Internas.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_LORVADEX.ZALBENO.REP_LORVADEX.Solicitud_Practicas_Internas.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class Tramite_Banamex
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    ''' <summary>
    ''' Like the others, this class keeps its .rpt name identical to the class name.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "Tramite_Banamex.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_LORVADEX.ZALBENO.REP_LORVADEX.Tramite_Banamex.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class
