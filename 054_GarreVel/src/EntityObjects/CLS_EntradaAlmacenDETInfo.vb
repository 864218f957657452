' Holds one detail line with a Producto key, a description and two Double amounts, Entrada and
' Precio; FieldNames gives each property's stored field name.
Imports MinetraCore.EntityObjects
Imports MinetraCore.Validations
Namespace EntityObjects
Public Class CLS_EntradaAlmacenDETInfo
    Public Property Id As Integer
    Public Property Descripcion1 As String
    Public Property Producto As String
    ''' <summary>
    ''' Stored as Double, so fractional values fit.
    ''' </summary>
    Public Property Entrada As Double
    Public Property Precio As Double

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Descripcion1 As String = "txt180"
        Public Const Producto As String = "cve138"
        Public Const Entrada As String = "num92"
        Public Const Precio As String = "num93"
    End Class
End Class

End Namespace
