' Carries one subsidy-criterion record, an Id and a Criterio text, with FieldNames giving the
' field-name string for each.
Imports GarreVel.BaseObject
Imports System.Xml.Serialization

Namespace EntityObjects
Public Class CLS_CriterioSubsidioInfo

#Region "Properties"
    Public Property Id() As Integer
    Public Property Criterio() As String

#End Region
Public Class FieldNames
Public Const Id As String = "Num_Doc"
Public Const Criterio As String = "txt75"

End Class
End Class
End Namespace
