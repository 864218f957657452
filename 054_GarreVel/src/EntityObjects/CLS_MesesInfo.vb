' Holds one month record as typed properties, with FieldNames giving each property's column name;
' most constants repeat the property name exactly, but Mes, NombredeMes and NumerodeMes map to
' differently named columns.
Imports GarreVel.Listas
Imports Procesos.ProcesosClass
Imports MinetraDAL.DAC
Imports System.Data.Common
Imports System.Data.SqlClient
Namespace EntityObjects
Public Class CLS_MesesInfo
    Public Property Id As Integer
    Public Property Mes As String
    Public Property DIAS_MES As Integer
    Public Property NUM_MES As String
    Public Property NombredeMes As String
    ''' <summary>
    ''' NumerodeMes is a Double while NUM_MES is a String, so the two month-number fields cannot be
    ''' swapped without a conversion.
    ''' </summary>
    Public Property NumerodeMes As Double
    Public Property NUMEROBIM As Integer
    Public Property BIM_MES1 As String
    Public Property BIM_MES2 As String

    Public Class FieldNames
        'Entidad
        Public Const Id = "Num_Doc"
        Public Const Mes = "txt66"
        Public Const DIAS_MES = "DIAS_MES"
        Public Const NUM_MES = "NUM_MES"
        Public Const NombredeMes = "NombreMes"
        Public Const NumerodeMes = "NumeroMes"
        Public Const NUMEROBIM = "NUMEROBIM"
        Public Const BIM_MES1 = "BIM_MES1"
        Public Const BIM_MES2 = "BIM_MES2"
    End Class

End Class
End Namespace
