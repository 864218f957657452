' Holds one Sucursal record with two Integer properties, five Double numbers and many string
' properties, each paired by identifier with a key constant in FieldNames. The earlier keys follow
' the coded txt, cve and num pattern. The later group uses keys equal to the property names
' themselves.
Namespace EntityObjects
    Public Class CLS_SucursalInfo
        Public Property Id As Integer
        Public Property Sucursal As String
        Public Property Gerente As String
        Public Property Clave As String
        Public Property RegistroPatronal As String
        ''' <summary>
        ''' CuentaContable, CodigoPostal and the three Telefono properties are Double, matching
        ''' their num-prefixed keys, so a value held here keeps no leading zeros or formatting
        ''' characters.
        ''' </summary>
        Public Property CuentaContable As Double
        Public Property CodigoPostal As Double
        Public Property Telefono1 As Double
        Public Property Telefono2 As Double
        Public Property Telefono3 As Double
        Public Property Estado As String
        Public Property Municipio As String
        Public Property Poblacion As String
        Public Property Colonia As String
        Public Property Calle As String
        Public Property Numero As String
        Public Property RFC As String
        Public Property NoAfiliacion As String
        Public Property Empresa As String
        Public Property Nombre As String
        Public Property NOMCOMERCIAL As String
        Public Property REPRESENTANTE1 As String
        Public Property OCUPACION1 As String
        Public Property REPRESENTANTE2 As String
        Public Property OCUPACION2 As String
        Public Property Refunica As Integer
        Public Property Subclave As String
        Public Property SERIE_TIMBRADO As String
        Public Property RECIBONET As String
        Public Property AUDITANET As String
        Public Property GUARDATA As String
        Public Property CLAVE_STPS As String

        Public Class FieldNames
            ''' <summary>
            ''' The Id key is written num_doc here, so a case-sensitive lookup would not match it
            ''' against Num_Doc.
            ''' </summary>
            Public Const Id As String = "num_doc"
            Public Const Sucursal As String = "txt12"
            Public Const Gerente As String = "txt13"
            Public Const Clave As String = "cve16"
            Public Const RegistroPatronal As String = "txt163"
            Public Const CuentaContable As String = "num146"
            Public Const CodigoPostal As String = "num148"
            Public Const Telefono1 As String = "num149"
            Public Const Telefono2 As String = "num150"
            Public Const Telefono3 As String = "num151"
            Public Const Estado As String = "txt314"
            Public Const Municipio As String = "txt315"
            Public Const Poblacion As String = "txt316"
            Public Const Colonia As String = "txt317"
            Public Const Calle As String = "txt318"
            Public Const Numero As String = "txt389"
            Public Const RFC As String = "txt492"
            Public Const NoAfiliacion As String = "txt493"
            Public Const Empresa As String = "cve349"
            Public Const Nombre As String = "txt576"

            ''' <summary>
            ''' From here on, each key repeats its property name, in upper case except refunica and
            ''' subclave, instead of using the coded prefixes above.
            ''' </summary>
            Public Const NOMCOMERCIAL As String = "NOMCOMERCIAL"
            Public Const REPRESENTANTE1 As String = "REPRESENTANTE1"
            Public Const OCUPACION1 As String = "OCUPACION1"
            Public Const REPRESENTANTE2 As String = "REPRESENTANTE2"
            Public Const OCUPACION2 As String = "OCUPACION2"
            Public Const Refunica As String = "refunica"
            Public Const Subclave As String = "subclave"
            Public Const SERIE_TIMBRADO As String = "SERIE_TIMBRADO"
            ''' <summary>
            ''' ID_RECIBONET has no property of that name in this class. The RECIBONET property
            ''' pairs with the key on the next line.
            ''' </summary>
            Public Const ID_RECIBONET As String = "ID_RECIBONET"
            Public Const RECIBONET As String = "RECIBONET"
            Public Const AUDITANET As String = "AUDITANET"
            Public Const GUARDATA As String = "GUARDATA"
            Public Const CLAVE_STPS As String = "CLAVE_STPS"

        End Class

    End Class
End Namespace
