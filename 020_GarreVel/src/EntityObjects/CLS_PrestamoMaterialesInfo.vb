' Carries one record linking a worker, given by a key and name parts, to a material with its key,
' description, quantity, unit, cost and serial number, plus two dates, two more strings and a
' balance, all as auto-implemented properties. FieldNames gives, under the same names, the column
' each property maps to.
Namespace EntityObjects
    Public Class CLS_PrestamoMaterialesInfo
#Region " Propiedades "

        Public Property Id() As Integer

        Public Property ClaveTrabajador() As String

        Public Property ApPaterno() As String

        Public Property ApMaterno() As String


        Public Property Nombre() As String

        Public Property FechaEntrega() As DateTime


        Public Property ClaveMaterial() As String

        Public Property Material() As String

        ''' <summary>
        ''' Cantidad, Costo and Saldo are Double and read 0 when unset; nothing here derives Saldo
        ''' from the other amounts.
        ''' </summary>
        Public Property Cantidad() As Double

        Public Property Medida() As String


        Public Property Costo() As Double

        Public Property NoSerie() As String

        Public Property Devolver() As DateTime

        Public Property Entregado() As String

        Public Property Saldo() As Double

        Public Property Recibio() As String
#End Region


        ''' <summary>
        ''' All 16 properties have a constant here, but the column numbers do not follow property
        ''' order: Nombre maps to txt351 while the later Material maps to txt344.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const ClaveTrabajador As String = "cve187"
            Public Const ApPaterno As String = "txt349"
            Public Const ApMaterno As String = "txt350"
            Public Const Nombre As String = "txt351"
            Public Const FechaEntrega As String = "fha343"
            Public Const ClaveMaterial As String = "cve188"
            Public Const Material As String = "txt344"
            Public Const Cantidad As String = "num159"
            Public Const Medida As String = "txt345"
            Public Const Costo As String = "num160"
            Public Const NoSerie As String = "txt346"
            Public Const Devolver As String = "fha347"
            Public Const Entregado As String = "txt348"
            Public Const Saldo As String = "num161"
            Public Const Recibio As String = "txt353"
        End Class

    End Class
End Namespace
