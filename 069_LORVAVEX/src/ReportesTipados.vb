' Reportes tipados que el código de esta parte crea (New X, o el CreateReport de un Cached*):
' cada uno es la clase que el diseñador de Crystal Reports genera sobre su X.rpt, reducida a lo que el
' código usa (ResourceName y FullResourceName). El sustituto de Crystal Reports (stubs/CrystalDecisions) no lee el
' diseño, así que no se incrusta ningún .rpt; exportar escribe el nombre, los parámetros, la fórmula y las filas.

Public Class NR000010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    ''' <summary>
    ''' Returns the bare file name of the report's .rpt as a fixed literal whose part before the
    ''' extension matches the class name, so renaming the class means editing this string and the
    ''' one in FullResourceName together, or the two will name different reports.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            ' Every read returns this same literal, whatever a caller last assigned, because the
            ' setter below stores nothing.
            Return "NR000010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Qualifies the resource name with the root namespace: the result is "LORVAVEX." followed by
    ''' exactly the text ResourceName returns, here "LORVAVEX." plus "NR000010_R.rpt", and every
    ''' class in this file keeps that pairing.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            ' The full name is written out as its own literal rather than built from ResourceName,
            ' so the pairing holds only while both literals are edited together.
            Return "LORVAVEX.NR000010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Same shape as NR000010_R: ResourceName gives "NR000011_R.rpt", FullResourceName adds the
''' "LORVAVEX." prefix, and assignments to either property are accepted and dropped.
''' </summary>
Public Class NR000011_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR000011_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR000011_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Reports under the name "NR100010_R.rpt"; the class name must stay unique in this namespace,
''' since two classes declared with one name would not compile.
''' </summary>
Public Class NR100010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR100010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR100010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Fixed pair "NR120010_R.rpt" and "LORVAVEX.NR120010_R.rpt"; both getters ignore any earlier Set,
''' so code that assigns a different name still reads these back.
''' </summary>
Public Class NR120010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR120010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR120010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' The letter inside the code is carried into both strings unchanged, giving "NR12A010_R.rpt" and
''' "LORVAVEX.NR12A010_R.rpt", which match the class name character for character.
''' </summary>
Public Class NR12A010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR12A010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR12A010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Returns "NR170010_R.rpt" and its namespaced form; because both properties override ReportClass,
''' any caller that reads them through the base type gets these values.
''' </summary>
Public Class NR170010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR170010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR170010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Same pattern for NR200010_R: the short name ends in ".rpt", and the full name is exactly the
''' short name with "LORVAVEX." in front.
''' </summary>
Public Class NR200010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR200010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR200010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' First of four classes whose names differ only in the last digit, NR300010_R to NR300013_R; a
''' typo in one literal would make it report a sibling's resource name.
''' </summary>
Public Class NR300010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR300010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR300010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Second of the NR30001x group, fixed to "NR300011_R.rpt" and "LORVAVEX.NR300011_R.rpt", with
''' setters that discard writes like the rest.
''' </summary>
Public Class NR300011_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR300011_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR300011_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Third of the group, fixed to "NR300012_R.rpt"; when a class is copied to add a report, both
''' literals and the class name all need the new code.
''' </summary>
Public Class NR300012_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR300012_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR300012_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Last of the NR30001x group, fixed to "NR300013_R.rpt" and "LORVAVEX.NR300013_R.rpt"; nothing in
''' it varies at run time.
''' </summary>
Public Class NR300013_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR300013_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR300013_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Start of the NR4000x0 series, whose codes end in 10, 20, 30 and 40 rather than stepping by one;
''' here the pair is "NR400010_R.rpt" and its prefixed form.
''' </summary>
Public Class NR400010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR400010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR400010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Second of that series, returning "NR400020_R.rpt"; FullResourceName must keep the dot between
''' "LORVAVEX" and the file name for the pairing to hold.
''' </summary>
Public Class NR400020_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR400020_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR400020_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Third of the series, "NR400030_R.rpt"; its Set accessors have empty bodies, so a write neither
''' throws nor changes what the getters return.
''' </summary>
Public Class NR400030_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR400030_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR400030_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Last of the NR4000x0 series, fixed to "NR400040_R.rpt" and "LORVAVEX.NR400040_R.rpt".
''' </summary>
Public Class NR400040_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR400040_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR400040_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Fixed to "NR500010_R.rpt"; because the getters return literals, the value does not depend on any
''' other state of the report object.
''' </summary>
Public Class NR500010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR500010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR500010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Fixed to "NR600010_R.rpt"; the class declares no fields, so every instance reports the same two
''' names.
''' </summary>
Public Class NR600010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR600010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR600010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Fixed to "NR610010_R.rpt" and "LORVAVEX.NR610010_R.rpt", one digit apart from NR600010_R above,
''' and that digit appears in the class name and both literals.
''' </summary>
Public Class NR610010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR610010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR610010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' First of the classes ending in _CAT instead of _R; the suffix is part of both strings, giving
''' "NR7B0010_CAT.rpt" and "LORVAVEX.NR7B0010_CAT.rpt".
''' </summary>
Public Class NR7B0010_CAT
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR7B0010_CAT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR7B0010_CAT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' The _CAT classes from NR7B to NR7N step through the letter after "NR7" and share every other
''' character; this one returns "NR7C0010_CAT.rpt".
''' </summary>
Public Class NR7C0010_CAT
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR7C0010_CAT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR7C0010_CAT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Returns "NR7D0010_CAT.rpt" and its prefixed form, with the same discarding setters as the
''' others.
''' </summary>
Public Class NR7D0010_CAT
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR7D0010_CAT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR7D0010_CAT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Fixed to "NR7E0010_CAT.rpt"; only the fourth character separates it from its neighbours, in the
''' class name and both literals alike.
''' </summary>
Public Class NR7E0010_CAT
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR7E0010_CAT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR7E0010_CAT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Returns "NR7F0010_CAT.rpt" and "LORVAVEX.NR7F0010_CAT.rpt".
''' </summary>
Public Class NR7F0010_CAT
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR7F0010_CAT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR7F0010_CAT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Returns "NR7G0010_CAT.rpt"; the full name is the prefix plus that same text, typed out by hand
''' rather than computed.
''' </summary>
Public Class NR7G0010_CAT
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR7G0010_CAT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR7G0010_CAT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Fixed to "NR7H0010_CAT.rpt"; writes to either property are swallowed by the empty setters.
''' </summary>
Public Class NR7H0010_CAT
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR7H0010_CAT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR7H0010_CAT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Returns "NR7I0010_CAT.rpt" and its "LORVAVEX."-prefixed form.
''' </summary>
Public Class NR7I0010_CAT
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR7I0010_CAT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR7I0010_CAT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Fixed to "NR7J0010_CAT.rpt"; like every class here, it derives straight from ReportClass and
''' adds nothing beyond the two overrides.
''' </summary>
Public Class NR7J0010_CAT
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR7J0010_CAT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR7J0010_CAT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Returns "NR7K0010_CAT.rpt" and "LORVAVEX.NR7K0010_CAT.rpt".
''' </summary>
Public Class NR7K0010_CAT
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR7K0010_CAT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR7K0010_CAT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Fixed to "NR7L0010_CAT.rpt"; the letter L appears in the class name and in both literals, and
''' all three must change together.
''' </summary>
Public Class NR7L0010_CAT
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR7L0010_CAT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR7L0010_CAT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Returns "NR7M0010_CAT.rpt" and the prefixed full name.
''' </summary>
Public Class NR7M0010_CAT
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR7M0010_CAT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR7M0010_CAT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Last of the lettered _CAT run, fixed to "NR7N0010_CAT.rpt" and "LORVAVEX.NR7N0010_CAT.rpt".
''' </summary>
Public Class NR7N0010_CAT
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR7N0010_CAT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR7N0010_CAT.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Back to the _R suffix, with "NR800010_R.rpt" and "LORVAVEX.NR800010_R.rpt".
''' </summary>
Public Class NR800010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR800010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR800010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Fixed to "NR8F0011_R.rpt"; this code contains a letter and ends in 11 rather than 10, and both
''' literals copy it exactly.
''' </summary>
Public Class NR8F0011_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR8F0011_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR8F0011_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Fixed to "NR8I0011_R.rpt"; it differs from NR8F0011_R only in the fourth character.
''' </summary>
Public Class NR8I0011_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR8I0011_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR8I0011_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' Fixed to "NR9I0010_R.rpt" and "LORVAVEX.NR9I0010_R.rpt".
''' </summary>
Public Class NR9I0010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NR9I0010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NR9I0010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

''' <summary>
''' The only class here whose name does not start with NR; it still keeps the rule that ResourceName
''' is the class name plus ".rpt", giving "Vencimientos_de_Contratos_Reef.rpt".
''' </summary>
Public Class Vencimientos_de_Contratos_Reef
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "Vencimientos_de_Contratos_Reef.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Prefixes the same name with "LORVAVEX."; the underscores are kept as written, so both
    ''' strings match the class name exactly.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.Vencimientos_de_Contratos_Reef.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class
