' Holds one detail row of a department: a Puesto key and five Double amounts, P100 through P10,
' each paired with a FieldNames string. CLS_DepartamentosInfo keeps a list of these rows in its
' Detalle property.
Namespace EntityObjects
Public Class CLS_DepartamentosDETInfo

    Public Property Id As Integer
    Public Property Puesto As String
    Public Property P100 As Double
    Public Property P75 As Double
    Public Property P50 As Double
    Public Property P25 As Double
    Public Property P10 As Double

    Public Class FieldNames
        Public Const Id As String = "NUM_DOC"
        Public Const Puesto As String = "cve12"
        Public Const P100 As String = "num11"
        Public Const P75 As String = "num12"
        Public Const P50 As String = "num13"
        Public Const P25 As String = "num14"
        Public Const P10 As String = "num15"

    End Class
End Class
End Namespace
