' Models a header-and-detail document: CLS_ListaTalentosInfo is the header and carries its rows as
' CLS_ListaTalentosDETInfo items in Detalle. Each class's FieldNames maps its properties to column
' name strings, and both use "Num_Doc" for Id.
Imports GarreVel.Listas
Imports Procesos.ProcesosClass
Imports MinetraDAL.DAC
Imports System.Data.Common
Imports System.Data.SqlClient
Namespace EntityObjects
Public Class CLS_ListaTalentosDETInfo
    Public Property Id As Integer
    Public Property Descripcion2 As String
    Public Property Talento As String
    Public Property Porcentaje As Double


    Public Class FieldNames
        'Entidad
        Public Const Id = "Num_Doc"
        Public Const Descripcion2 = "txt508"
        Public Const Talento = "cve259"
        Public Const Porcentaje = "num274"
    End Class

End Class
Public Class CLS_ListaTalentosInfo
    Public Property Id As Integer
    Public Property Descripcion0 As String
    ''' <summary>
    ''' Detalle has no column constant and starts as Nothing, so a list must be assigned before rows
    ''' are added.
    ''' </summary>
    Public Property Detalle As List(Of CLS_ListaTalentosDETInfo)

    Public Class FieldNames
        'Entidad
        Public Const Id = "Num_Doc"
        Public Const Descripcion0 = "txt507"
    End Class

End Class

End Namespace
