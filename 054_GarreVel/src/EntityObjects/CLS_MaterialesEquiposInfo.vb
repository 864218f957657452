' Holds one material or equipment record as plain typed properties, and the nested FieldNames
' class gives the column name string that matches each property.
Imports GarreVel.Listas
Imports Procesos.ProcesosClass
Imports MinetraDAL.DAC
Imports System.Data.Common
Imports System.Data.SqlClient
Namespace EntityObjects
Public Class CLS_MaterialesEquiposInfo
    Public Property Id As Integer
    Public Property Descripcion As String
    Public Property Medida As String
    Public Property TipoMaterial As String
    Public Property Clave As String
    Public Property UnidadaControlar As Double
    Public Property Expira As Double
    Public Property Precio As Double

    ''' <summary>
    ''' Const values are copied into calling code at compile time, so renaming a column here means
    ''' rebuilding every assembly that reads these constants.
    ''' </summary>
    Public Class FieldNames
        'Entidad
        Public Const Id = "Num_Doc"
        Public Const Descripcion = "txt247"
        Public Const Medida = "txt248"
        Public Const TipoMaterial = "txt249"
        Public Const Clave = "cve162"
        Public Const UnidadaControlar = "num119"
        Public Const Expira = "num120"
        Public Const Precio = "num121"
    End Class
End Class
End Namespace
