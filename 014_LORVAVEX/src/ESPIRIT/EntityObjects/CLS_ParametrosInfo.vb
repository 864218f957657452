' Holds period-range parameters, all as String properties. A nested FieldNames class gives the
' field name paired with each property under the same identifier.
Namespace ESPIRIT.EntityObjects
Public Class CLS_ParametrosInfo

    Public Property Id As Integer
    ''' <summary>
    ''' Months and years are kept as Strings, so comparing two of them orders by text rather than by
    ''' number ("10" sorts before "9"). Nothing here checks that a start value comes before its end
    ''' value.
    ''' </summary>
    Public Property MesInicial As String
    Public Property MesFinal As String
    Public Property AnoInicio As String
    Public Property AnoFinal As String
    Public Property BimestreInicial As String
    Public Property BimestreFinal As String
    Public Property Especial1 As String
    Public Property Especial2 As String
    Public Property MesAcomulacion As String
    Public Property Mes_Contable As String
    Public Property Incluye_Bajas As String
    Public Property Incluye_Ingresos As String

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const MesInicial As String = "cve65"
        Public Const MesFinal As String = "cve66"
        Public Const AnoInicio As String = "cve67"
        Public Const AnoFinal As String = "cve68"
        Public Const BimestreInicial As String = "cve69"
        Public Const BimestreFinal As String = "cve70"
        Public Const Especial1 As String = "cve71"
        Public Const Especial2 As String = "cve72"
        Public Const MesAcomulacion As String = "cve73"
        ''' <summary>
        ''' Unlike the cve-numbered names above, these last three field names are identical to their
        ''' property names.
        ''' </summary>
        Public Const Mes_Contable As String = "Mes_Contable"
        Public Const Incluye_Bajas As String = "Incluye_Bajas"
        Public Const Incluye_Ingresos As String = "Incluye_Ingresos"
    End Class

End Class

End Namespace
