' Reportes tipados que el código de esta parte crea (New X, o el CreateReport de un Cached*):
' cada uno es la clase que el diseñador de Crystal Reports genera sobre su X.rpt, reducida a lo que el
' código usa (ResourceName y FullResourceName). El sustituto de Crystal Reports (stubs/CrystalDecisions) no lee el
' diseño, así que no se incrusta ningún .rpt; exportar escribe el nombre, los parámetros, la fórmula y las filas.

Public Class Contrato_Determinado
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "Contrato_Determinado.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "TORVIRIO.ZALBENO.TORVIRIO.Contrato_Determinado.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class Contrato_Indeterminado
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "Contrato_Indeterminado.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "TORVIRIO.ZALBENO.TORVIRIO.Contrato_Indeterminado.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class Contratos_Masivos
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "Contratos_Masivos.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "TORVIRIO.ZALBENO.TORVIRIO.Contratos_Masivos.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class

Public Class Paquete_Alta
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "Paquete_Alta.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "TORVIRIO.ZALBENO.TORVIRIO.Paquete_Alta.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class
