' Sustituye a la clase tipada que Crystal Reports genera para PreNomina_Unico.rpt (la prenómina detallada por agrupación; NC510011, NC520011):
' ningún .rpt está en el repositorio; el reporte lo rinde el sustituto de CrystalDecisions (stubs/CrystalDecisions)
' con los parámetros y la fórmula de selección que el formulario le pone.
Public Class PreNomina_Unico
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "PreNomina_Unico.rpt"
        End Get
        Set(ByVal value As String)
        End Set
    End Property

End Class
