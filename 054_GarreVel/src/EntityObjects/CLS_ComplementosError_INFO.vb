' Holds string constants for another record kind in the same FieldNames.Header layout, and the
' class has no instance members of its own. Every constant's text equals its name except Id, which
' gives "NUM_DOC", the same text used by most sibling classes.
Namespace EntityObjects
Public Class CLS_ComplementosError_INFO
#Region "Variables"
#End Region

#Region "Propiedades"
#End Region

#Region "Propiedades sólo lectura"
#End Region

#Region "Metodos"
#End Region

#Region "FieldNames"
    Public Class FieldNames

#Region "Campos Header"
        Public Class Header
            Public Const Id As String = "NUM_DOC"
            Public Const RFCEmisor As String = "RFCEmisor"
            Public Const RFCReceptor As String = "RFCReceptor"
            Public Const UUID As String = "UUID"
            Public Const VersionComplemento As String = "VersionComplemento"
            Public Const FechaEmision As String = "FechaEmision"
            Public Const FechaPago As String = "FechaPago"
            Public Const FechaInicial As String = "FechaInicial"
            Public Const FechaFinal As String = "FechaFinal"
            Public Const Ejercicio As String = "Ejercicio"
            Public Const Periodo As String = "Periodo"
            Public Const Bitacora As String = "Bitacora"
        End Class
#End Region

    End Class
#End Region

End Class
End Namespace
