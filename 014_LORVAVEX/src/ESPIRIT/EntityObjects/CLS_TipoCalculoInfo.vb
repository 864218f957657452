' Holds a three-property record, with FieldNames mapping each property to a column, plus an enum
' numbering calculation kinds 0 to 6.
Namespace ESPIRIT.EntityObjects
Public Class CLS_TipoCalculoInfo
    Property Id As Integer
    Property Clave As String
    Property Descripcion As String


    Enum eTipoCalculo
        ''' <summary>
        ''' Zero is Nome, the value an unset eTipoCalculo field defaults to.
        ''' </summary>
        Nome = 0
        Nomina = 1
        Aguinaldo = 2
        FondoDeAhorro = 3
        PeriodoEspecial = 4
        Finiquito = 5
        PTU = 6
    End Enum

    Public Class FieldNames
        Public Const Id As String = "num_doc"
        Public Const Clave As String = "Clave"
        Public Const Descripcion As String = "Descripcion"
    End Class
End Class
End Namespace
