' Calculation-type record with Id, Clave and Descripcion, plus the eTipoCalculo enum.
Namespace EntityObjects
Public Class CLS_TipoCalculoInfo

    Public Class FieldNames
        Public Const Id As String = "num_doc"
        Public Const Clave As String = "Clave"
        Public Const Descripcion As String = "Descripcion"
    End Class
    ''' <summary>
    ''' Values are set explicitly from 0 to 6, so reordering the members keeps each stored integer
    ''' the same.
    ''' </summary>
    Public Enum eTipoCalculo
        Nome = 0
        Nomina = 1
        Aguinaldo = 2
        FondoDeAhorro = 3
        PeriodoEspecial = 4
        Finiquito = 5
        PTU = 6
    End Enum

    Public Property Id As Integer
    Public Property Clave As String
    Public Property Descripcion As String


End Class
End Namespace
