' Reporte tipado del reparto de PTU (PT100010, botón Imprimir): la clase que el diseñador de Crystal Reports genera
' sobre PT100010_R.rpt, reducida a lo que el código usa. El sustituto de Crystal Reports (stubs/CrystalDecisions) no
' lee el diseño, así que no se incrusta ningún .rpt.
Public Class PT100010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "PT100010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.ESPIRIT.PTU.PT100010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class
