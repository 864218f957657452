' Reporte tipado que el código de ReciboNETCore crea (el CreateReport de CachedeFactNomina_CFDI_V1_2):
' la clase que el diseñador de Crystal Reports genera sobre eFactNomina_CFDI_V1_2.rpt, reducida a lo
' que el código usa (ResourceName y FullResourceName). El sustituto de Crystal Reports (stubs/CrystalDecisions) no lee
' el diseño, así que no se incrusta ningún .rpt; exportar escribe el nombre, los parámetros, la fórmula y las filas.

Public Class eFactNomina_CFDI_V1_2
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "eFactNomina_CFDI_V1_2.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.MINETRA.Satelites.ReciboNETCore.eFactNomina_CFDI_V1_2.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class
