' Holds a concept key and description, four Double figures (MONTO, DIAS, HORAS, TOTAL) and a TIPO
' string under an Id. FieldNames holds one name string per property under the same identifier.
Imports Gallalin.Minetra.Conta.Core.Framework
Imports Gallalin.Minetra.Conta.Data.Framework
Imports Gallalin.Minetra.Conta.Logic.Framework
Imports System.Data.SqlClient


Namespace EntityObjects
    Public Class CLS_CapturasFiniquitosDETInfo
        Public Property Id As Integer
        Public Property ClaveConsepto As String
        Public Property DescConsepto As String
        ''' <summary>
        ''' Nothing in this class derives TOTAL from MONTO, DIAS or HORAS; each figure is set on its
        ''' own.
        ''' </summary>
        Public Property MONTO As Double
        Public Property DIAS As Double
        Public Property HORAS As Double
        Public Property TOTAL As Double
        Public Property TIPO As String


        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const ClaveConsepto As String = "cve339"
            Public Const DescConsepto As String = "txt563"
            Public Const MONTO As String = "num331"
            Public Const DIAS As String = "num332"
            Public Const HORAS As String = "num333"
            Public Const TOTAL As String = "num334"
            Public Const TIPO As String = "txt566"

        End Class
    End Class
End Namespace
