' Pairs a ClaveCaptura with its Captura text under an Id; the nested FieldNames class supplies the
' matching name strings, with Id again mapped to Num_Doc.
Option Strict On
Imports Gallalin.Minetra.Conta.Core.Framework
Imports Gallalin.Minetra.Conta.Logic.Framework
Imports Gallalin.Minetra.Conta.Data.Framework
Imports System.Data.SqlClient

Namespace EntityObjects
    Public Class CLS_CapturaConceptoInfo
        Public Property Id As Integer
        Public Property ClaveCaptura As String
        Public Property Captura As String
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const ClaveCaptura As String = "cve348"
            Public Const Captura As String = "txt570"
        End Class
    End Class
End Namespace
