' Stores one corrective-measure record as typed properties, with FieldNames pairing each one to
' its column name; Id here uses lowercase "num_doc" while sibling entities use "Num_Doc".
Imports GarreVel.Listas
Imports Procesos.ProcesosClass
Imports MinetraDAL.DAC
Imports System.Data.Common
Imports System.Data.SqlClient
Namespace EntityObjects
Public Class CLS_MedidasCorrectivasInfo
    Public Property Id As Integer
    Public Property Descripcion As String
    Public Property Clave As String
    Public Property Origen As String


    Public Class FieldNames
        'Entidad
        Public Const Id = "num_doc"
        Public Const Descripcion = "txt21"
        Public Const Clave = "cve30"
        Public Const Origen = "cve31"
    End Class

End Class
End Namespace
