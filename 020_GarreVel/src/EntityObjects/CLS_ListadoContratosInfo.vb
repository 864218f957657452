' Holds one contract-list record: the worker key and names for the header, plus Detalle with one
' entry per contract, filled and read by CLS_ListadoContratosDAL.
Namespace EntityObjects
Public Class CLS_ListadoContratosInfo : Inherits MSBase.CLS_MSBase

#Region "Atributos"

#End Region

#Region "Propiedades"

    Public Overrides ReadOnly Property ClassName() As String
        Get
            Return "GarreVel.EntityObjects.CLS_ListadoContratos"
        End Get
    End Property

#Disable Warning IDE1006 ' Estilos de nombres
    Public Property nomCatalogo As String
#Enable Warning IDE1006 ' Estilos de nombres

    Public Property ClaveTrabajador As String = 0

    Public Property Nombre As String = 0

    Public Property ApellidoPaterno As String = 0

    Public Property ApellidoMaterno As String = 0

    ''' <summary>
    ''' Starts as an empty list, so the DAL can add rows and loop over it without a null check.
    ''' </summary>
    Public Property Detalle As New List(Of CLS_ListadoContratosDETInfo)

#End Region

#Region "Métodos"
#End Region

End Class
End Namespace
