' Carries an Id, Banco and Clave as plain properties, with FieldNames giving the string name for
' each under the same identifier and Id mapped to Num_Doc.
Option Strict On
Imports Gallalin.Minetra.Conta.Data.Framework
Imports System.Data.SqlClient
Imports Gallalin.Minetra.Conta.Core.Framework
Imports Gallalin.Minetra.Conta.Logic.Framework

Namespace EntityObjects
    Public Class CLS_AforeInfo
        Public Property Id As Integer
        Public Property Banco As String
        Public Property Clave As String
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Banco As String = "txt118"
            Public Const Clave As String = "cve113"
        End Class
    End Class
End Namespace
