' Holds one calculation concept record: a key, a description, an ordering, a procedure Id and six
' Double amounts. FieldNames maps each property to a column whose name mostly equals the
' property's.
Imports System.Data.SqlClient
Imports MinetraCore.v5_2_3_0.DAL

Namespace EntityObjects
    Public Class CLS_ConceptosCalculoInfo
        Public Property Id() As Integer
        Public Property Clave As String
        Public Property Descripcion As String
        Public Property Orden As Double
        Public Property TipoCalculo As Double
        Public Property IdProcedimiento As Integer
        Public Property Cap1 As Double
        Public Property Cap2 As Double
        Public Property Cap3 As Double
        Public Property Total As Double
        Public Property Exento As Double
        Public Property Gravado As Double
        Public Class FieldNames
            ''' <summary>
            ''' Constants here that lack As String take their type from the string literal they are
            ''' given.
            ''' </summary>
            Public Const Id = "num_doc"
            Public Const Clave = "Clave"
            Public Const Descripcion = "Descripcion"
            Public Const Orden = "Orden"
            Public Const TipoCalculo As String = "TipoCalculo"
            Public Const IdProcedimiento = "IdProcedimiento"
            Public Const Cap1 = "Cap1"
            Public Const Cap2 = "Cap2"
            Public Const Cap3 = "Cap3"
            Public Const Total = "Total"
            Public Const Exento = "Exento"
            ''' <summary>
            ''' The Gravado property reads from the column Grabado, so column lookups must use this
            ''' constant rather than the property name.
            ''' </summary>
            Public Const Gravado = "Grabado"
        End Class
    End Class
End Namespace
