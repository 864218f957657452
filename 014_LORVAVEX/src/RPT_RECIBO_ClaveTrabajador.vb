' Sustituye a la clase tipada que Crystal Reports genera para RPT_RECIBO_ClaveTrabajador.rpt (el recibo de nómina por clave de trabajador; NC510011, NC520011, NR100010):
' ningún .rpt está en el repositorio; el reporte lo rinde el sustituto de CrystalDecisions (stubs/CrystalDecisions)
' con los parámetros y la fórmula de selección que el formulario le pone.
Public Class RPT_RECIBO_ClaveTrabajador
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "RPT_RECIBO_ClaveTrabajador.rpt"
        End Get
        Set(ByVal value As String)
        End Set
    End Property

End Class
