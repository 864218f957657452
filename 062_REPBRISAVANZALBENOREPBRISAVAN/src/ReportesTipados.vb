' Reportes tipados que el código de esta parte crea (New X, o el CreateReport de un Cached*):
' cada uno es la clase que el diseñador de Crystal Reports genera sobre su X.rpt, reducida a lo que el
' código usa (ResourceName y FullResourceName). El sustituto de Crystal Reports (stubs/CrystalDecisions) no lee el
' diseño, así que no se incrusta ningún .rpt; exportar escribe el nombre, los parámetros, la fórmula y las filas.

Public Class carrer_profile
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    ''' <summary>
    ''' The getter returns a fixed file name, and the setter throws away any assigned value, so
    ''' ResourceName reads "carrer_profile.rpt" even after a caller sets it.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "carrer_profile.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' The full name is the REP_BRISAVAN.ZALBENO.REP_BRISAVAN prefix, a dot, then ResourceName.
    ''' Both are separate literals, so editing one without the other leaves them out of step.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_BRISAVAN.ZALBENO.REP_BRISAVAN.carrer_profile.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' This type and CARTA_CONSTANCIA_TRABAJO_BRISAVAN differ only by "DE_" and carry different .rpt
''' names. Code that creates one gets that report's name, not the other's.
''' </summary>
Public Class CARTA_CONSTANCIA_DE_TRABAJO_BRISAVAN
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' This literal includes "DE_" exactly as the class name does.
            Return "CARTA_CONSTANCIA_DE_TRABAJO_BRISAVAN.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_BRISAVAN.ZALBENO.REP_BRISAVAN.CARTA_CONSTANCIA_DE_TRABAJO_BRISAVAN.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' A separate report type from CARTA_CONSTANCIA_DE_TRABAJO_BRISAVAN, with its own two name strings.
''' </summary>
Public Class CARTA_CONSTANCIA_TRABAJO_BRISAVAN
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "CARTA_CONSTANCIA_TRABAJO_BRISAVAN.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_BRISAVAN.ZALBENO.REP_BRISAVAN.CARTA_CONSTANCIA_TRABAJO_BRISAVAN.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Like the other classes here, it adds only the two name properties. Everything else comes from
''' ReportClass.
''' </summary>
Public Class CARTA_GUARDERIA_BRISAVAN
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "CARTA_GUARDERIA_BRISAVAN.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' Assigning FullResourceName has no effect; the getter always returns this literal.
            Return "REP_BRISAVAN.ZALBENO.REP_BRISAVAN.CARTA_GUARDERIA_BRISAVAN.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' C_PROPINAS and S_PROPINAS are two types with their own names. The choice between them belongs to
''' whatever code creates them.
''' </summary>
Public Class CARTA_INGRESOS_BRISAVAN_C_PROPINAS
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "CARTA_INGRESOS_BRISAVAN_C_PROPINAS.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_BRISAVAN.ZALBENO.REP_BRISAVAN.CARTA_INGRESOS_BRISAVAN_C_PROPINAS.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Its names differ from the C_PROPINAS class only in the S.
''' </summary>
Public Class CARTA_INGRESOS_BRISAVAN_S_PROPINAS
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "CARTA_INGRESOS_BRISAVAN_S_PROPINAS.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_BRISAVAN.ZALBENO.REP_BRISAVAN.CARTA_INGRESOS_BRISAVAN_S_PROPINAS.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' ResourceName is the class name plus ".rpt", as in every class in this file.
''' </summary>
Public Class CARTA_INGRESOS_PARA_INFONAVIT_BRISAVAN
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "CARTA_INGRESOS_PARA_INFONAVIT_BRISAVAN.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_BRISAVAN.ZALBENO.REP_BRISAVAN.CARTA_INGRESOS_PARA_INFONAVIT_BRISAVAN.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Both properties return fixed literals, so renaming the class leaves the report name unchanged
''' unless the strings are edited too.
''' </summary>
Public Class CARTA_PATRONAL_DATOS_IMSS_BRISAVAN
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "CARTA_PATRONAL_DATOS_IMSS_BRISAVAN.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_BRISAVAN.ZALBENO.REP_BRISAVAN.CARTA_PATRONAL_DATOS_IMSS_BRISAVAN.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' The setters are empty, so the report name cannot be redirected at run time by assigning either
''' property.
''' </summary>
Public Class CARTA_RECOMENDACION_BRISAVAN
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "CARTA_RECOMENDACION_BRISAVAN.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_BRISAVAN.ZALBENO.REP_BRISAVAN.CARTA_RECOMENDACION_BRISAVAN.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Both getters return strings that match the class name character for character.
''' </summary>
Public Class CARTA_REPOSICION_TARJETA_BANCO_BRISAVAN
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "CARTA_REPOSICION_TARJETA_BANCO_BRISAVAN.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_BRISAVAN.ZALBENO.REP_BRISAVAN.CARTA_REPOSICION_TARJETA_BANCO_BRISAVAN.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' The literals keep the class's lowercase spelling.
''' </summary>
Public Class master_data_sheet
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "master_data_sheet.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_BRISAVAN.ZALBENO.REP_BRISAVAN.master_data_sheet.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' The full name again ends with the exact ResourceName literal.
''' </summary>
Public Class MOVIMIENTOS_DE_PERSONAL
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "MOVIMIENTOS_DE_PERSONAL.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_BRISAVAN.ZALBENO.REP_BRISAVAN.MOVIMIENTOS_DE_PERSONAL.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' The coded reports from here through NR9X0011_R are named with the same pattern: the class name,
''' ".rpt", and the shared prefix.
''' </summary>
Public Class NC290011_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NC290011_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_BRISAVAN.ZALBENO.REP_BRISAVAN.NC290011_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Only the code-name part changes from one class to the next. The prefix is identical.
''' </summary>
Public Class NR850013_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR850013_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_BRISAVAN.ZALBENO.REP_BRISAVAN.NR850013_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' The "Q" in the name is carried into both literals unchanged.
''' </summary>
Public Class NR8Q0011_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR8Q0011_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_BRISAVAN.ZALBENO.REP_BRISAVAN.NR8Q0011_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Like its neighbours, it has two read-only-in-effect overrides and no other members.
''' </summary>
Public Class NR9J0012_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR9J0012_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_BRISAVAN.ZALBENO.REP_BRISAVAN.NR9J0012_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Both strings keep the same "O" spelling as the class name.
''' </summary>
Public Class NR9O0012_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR9O0012_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_BRISAVAN.ZALBENO.REP_BRISAVAN.NR9O0012_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' The pattern is the same: ResourceName "NR9P0011_R.rpt" preceded by the REP_BRISAVAN prefix.
''' </summary>
Public Class NR9P0011_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR9P0011_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_BRISAVAN.ZALBENO.REP_BRISAVAN.NR9P0011_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' The last code-named report outside the namespace block follows the same naming rule.
''' </summary>
Public Class NR9X0011_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR9X0011_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_BRISAVAN.ZALBENO.REP_BRISAVAN.NR9X0011_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' The "_NUEVO" suffix is part of both returned names, not something added on top.
''' </summary>
Public Class RECIBOSMATRIZ_BRISAVAN_NUEVO
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "RECIBOSMATRIZ_BRISAVAN_NUEVO.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_BRISAVAN.ZALBENO.REP_BRISAVAN.RECIBOSMATRIZ_BRISAVAN_NUEVO.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Namespace Global.LORVAVEX

    ''' <summary>
    ''' This class is declared inside Global.LORVAVEX, so code reaches it as LORVAVEX.NR8D0011_R.
    ''' Its FullResourceName still uses the same REP_BRISAVAN prefix as the classes declared outside
    ''' the namespace block.
    ''' </summary>
    Public Class NR8D0011_R
        Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

        Public Overrides Property ResourceName() As String
            Get
                Return "NR8D0011_R.rpt"
            End Get
            Set(ByVal value As String)
                ' Do nothing
            End Set
        End Property

        Public Overrides Property FullResourceName() As String
            Get
                ' The namespace declaration does not change this string. It is the same
                ' prefix-plus-name form as the other classes.
                Return "REP_BRISAVAN.ZALBENO.REP_BRISAVAN.NR8D0011_R.rpt"
            End Get
            Set(ByVal value As String)
                ' Do nothing
            End Set
        End Property
    End Class

End Namespace
