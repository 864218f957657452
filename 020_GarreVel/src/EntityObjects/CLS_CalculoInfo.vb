' Holds a Clave and Descripcion with an Id, and FieldNames gives each property's string name under
' the same identifier, Id mapping to Num_Doc as in the other entities.
Option Strict On

Imports Gallalin.Minetra.Conta.Data.Framework
Imports System.Data.SqlClient
Imports Gallalin.Minetra.Conta.Core.Framework
Imports Gallalin.Minetra.Conta.Logic.Framework


Namespace EntityObjects
    Public Class CLS_CalculoInfo
        Public Property Id As Integer
        Public Property Clave As String
        Public Property Descripcion As String
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Clave As String = "cve105"
            Public Const Descripcion As String = "txt340"
        End Class
    End Class
End Namespace
