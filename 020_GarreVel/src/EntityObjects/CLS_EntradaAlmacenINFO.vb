' Holds an entry record as a header object with a list of detail rows, plus the row class itself.
' Each class pairs its properties with a nested FieldNames class of string constants, one per
' property, naming the external field that property corresponds to.
Namespace EntityObjects
    Public Class CLS_EntradaAlmacenDETInfo
        Public Sub New()
        End Sub
        Public Property Id As Int32
        Public Property Descripcion1 As String
        Public Property Producto As String
        Public Property Entrada As Double
        Public Property Precio As Double
        Public Class FieldNames
            ''' <summary>
            ''' The header and detail classes both map Id to Num_Doc, so the two levels share one
            ''' field name for their identifier.
            ''' </summary>
            Public Const Id As String = "Num_Doc" ''int
            Public Const Descripcion1 As String = "txt180"
            Public Const Producto As String = "cve138"
            Public Const Entrada As String = "num92"
            Public Const Precio As String = "num93"
        End Class
    End Class

    Public Class CLS_EntradaAlmacenInfo
        Public Sub New()
        End Sub
        Public Property Id As Int32
        Public Property FechaEntrada As DateTime
        Public Property Proveedor As String
        ''' <summary>
        ''' The constructor does not create this list, so it stays Nothing until one is assigned;
        ''' assign a list before adding rows.
        ''' </summary>
        Public Property Detalle As List(Of CLS_EntradaAlmacenDETInfo)
        Public Class FieldNames
            Public Const Id As String = "Num_Doc" ''int
            Public Const FechaEntrada As String = "fha179"
            Public Const Proveedor As String = "cve137"
        End Class
    End Class
End Namespace
