' Holds one EntidadFederativa record with its keys, a code, an Integer percentage and two country
' values. FieldNames maps each property to its field string.
Namespace EntityObjects
Public Class CLS_EntidadFederativaInfo
    Public Property Id As Integer
    Public Property ClaveEntidad As String
    Public Property EntidadFederativa As String
    Public Property Codigo As String
    Public Property Porcentaje As Integer
    Public Property Pais As String
    Public Property PaisSAT As String

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const ClaveEntidad As String = "cve269"
        Public Const EntidadFederativa As String = "txt534"
        Public Const Codigo As String = "cve270"
        Public Const Porcentaje As String = "porcentaje"
        Public Const Pais As String = "PAIS"
        Public Const PaisSAT As String = "PAIS_SAT"
        ''' <summary>
        ''' The only constant with no matching property, so its field cannot be kept on an instance
        ''' of this class.
        ''' </summary>
        Public Const Edo_SAT As String = "Edo_SAT"
    End Class
End Class
End Namespace
