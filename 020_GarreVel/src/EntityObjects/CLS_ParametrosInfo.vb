' Holds one record of period parameters (months, years, bimesters, two special values,
' accumulation month) as Strings, with FieldNames giving each property's stored field name.
Namespace EntityObjects
    Public Class CLS_ParametrosInfo
        Public Property Id As Integer
        ''' <summary>
        ''' Values are Strings, so months, years and bimesters are not range-checked here; unset
        ''' ones are Nothing.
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
            Public Const Id = "Num_Doc"
            Public Const MesInicial = "cve65"
            Public Const MesFinal = "cve66"
            Public Const AnoInicio = "cve67"
            Public Const AnoFinal = "cve68"
            Public Const BimestreInicial = "cve69"
            Public Const BimestreFinal = "cve70"
            Public Const Especial1 = "cve71"
            Public Const Especial2 = "cve72"
            Public Const MesAcomulacion = "cve73"
            ''' <summary>
            ''' Unlike the cve-numbered fields above, these three field names equal their property
            ''' names, so renaming a property must leave the constant text unchanged.
            ''' </summary>
            Public Const Mes_Contable = "Mes_Contable"
            Public Const Incluye_Bajas = "Incluye_Bajas"
            Public Const Incluye_Ingresos = "Incluye_Ingresos"
        End Class
    End Class
End Namespace
