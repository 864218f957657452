' Holds the settings of one concept record as plain properties, mostly strings, with a few Double
' values for the exempt amounts and the calculation order. The nested FieldNames class gives a
' string name for every property under the same identifier, so the two lists must be kept in step
' when a property is added or renamed. The file has no Option Strict On line, so it compiles under
' whatever the project's setting is.
Imports Gallalin.Minetra.Conta.Data.Framework
Imports Gallalin.Minetra.Conta.Logic.Framework
Imports System.Data.SqlClient
Imports Gallalin.Minetra.Conta.Core.Framework

Namespace EntityObjects
    Public Class CLS_AltaConseptosSaldoInfo

        Public Property Id As Integer
        Public Property Clave As String
        Public Property Descripcion As String
        Public Property TipoConcepto As String
        Public Property Vigente As String
        Public Property Volumen As String
        Public Property Frecuencia As String
        Public Property Impresion As String
        Public Property CalculoISPT As String
        Public Property CuentaAbono As String
        Public Property CuentaCargo As String
        Public Property CantExentaPesos As Double
        Public Property CantExentaSalMin As Double
        Public Property Consepto1 As String
        Public Property Consepto2 As String
        Public Property Consepto3 As String
        ''' <summary>
        ''' OrdendeCalculo is a Double rather than an integer, so fractional values are accepted
        ''' here.
        ''' </summary>
        Public Property OrdendeCalculo As Double
        Public Property Variabilidad As String
        Public Property ConceptoRelacionado As String

        ''' <summary>
        ''' Name prefixes follow the property types: String properties map to cve or txt names,
        ''' Double properties to num names, and Id to Num_Doc.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Clave As String = "cve319"
            Public Const Descripcion As String = "txt540"
            Public Const TipoConcepto As String = "cve320"
            Public Const Vigente As String = "cve321"
            Public Const Volumen As String = "cve322"
            Public Const Frecuencia As String = "cve323"
            Public Const Impresion As String = "cve324"
            Public Const CalculoISPT As String = "cve325"
            Public Const CuentaAbono As String = "cve326"
            Public Const CuentaCargo As String = "cve327"
            Public Const CantExentaPesos As String = "num311"
            Public Const CantExentaSalMin As String = "num312"
            Public Const Consepto1 As String = "txt541"
            Public Const Consepto2 As String = "txt542"
            Public Const Consepto3 As String = "txt543"
            Public Const OrdendeCalculo As String = "num313"
            Public Const Variabilidad As String = "txt544"
            Public Const ConceptoRelacionado As String = "cve328"
        End Class

    End Class
End Namespace
