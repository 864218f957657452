Namespace EntityObjects
''' <summary>
''' Record for one company branch, with its address, tax registration and contact fields. Numeric
''' columns are held as Double, so an unset one reads as 0, not Nothing, and 0 cannot be told apart
''' from a stored zero. Unset strings stay Nothing.
''' </summary>
Public Class CLS_SucursalInfo
    ''' <summary>
    ''' num_doc
    ''' </summary>
    Public Property Id As Integer
    ''' <summary>
    ''' txt12
    ''' </summary>
    Public Property Sucursal As String
    ''' <summary>
    ''' txt13
    ''' </summary>
    Public Property Gerente As String
    ''' <summary>
    ''' cve16
    ''' </summary>
    Public Property Clave As String
    ''' <summary>
    ''' txt163
    ''' </summary>
    Public Property RegistroPatronal As String
    ''' <summary>
    ''' num146
    ''' </summary>
    Public Property CuentaContable As Double
    ''' <summary>
    ''' num148
    ''' </summary>
    Public Property CodigoPostal As Double
    ''' <summary>
    ''' num149
    ''' </summary>
    Public Property Telefono1 As Double
    ''' <summary>
    ''' num150
    ''' </summary>
    Public Property Telefono2 As Double
    ''' <summary>
    ''' num151
    ''' </summary>
    Public Property Telefono3 As Double
    ''' <summary>
    ''' txt314
    ''' </summary>
    Public Property Estado As String
    ''' <summary>
    ''' txt315
    ''' </summary>
    Public Property Municipio As String
    ''' <summary>
    ''' txt316
    ''' </summary>
    Public Property Poblacion As String
    ''' <summary>
    ''' txt317
    ''' </summary>
    Public Property Colonia As String
    ''' <summary>
    ''' txt318
    ''' </summary>
    Public Property Calle As String
    ''' <summary>
    ''' txt389
    ''' </summary>
    Public Property Numero As String
    ''' <summary>
    ''' txt492
    ''' </summary>
    Public Property RFC As String
    ''' <summary>
    ''' txt493
    ''' </summary>
    Public Property NoAfiliacion As String
    ''' <summary>
    ''' Cve349
    ''' </summary>
    Public Property Empresa As String
    ''' <summary>
    ''' Txt576
    ''' </summary>
    Public Property Nombre As String
    ''' <summary>
    ''' Nomcomercial
    ''' </summary>
    Public Property NOMCOMERCIAL As String
    ''' <summary>
    ''' Representante1
    ''' </summary>
    Public Property REPRESENTANTE1 As String
    ''' <summary>
    ''' OCUPACION1
    ''' </summary>
    Public Property OCUPACION1 As String
    ''' <summary>
    ''' REPRESENTANTE2
    ''' </summary>
    Public Property REPRESENTANTE2 As String
    ''' <summary>
    ''' OCUPACION2
    ''' </summary>
    Public Property OCUPACION2 As String
    ''' <summary>
    ''' Refunica
    ''' </summary>
    Public Property Refunica As Integer
    ''' <summary>
    ''' Subclave
    ''' </summary>
    Public Property Subclave As String
    ''' <summary>
    ''' SERIE_TIMBRADO
    ''' </summary>
    Public Property SERIE_TIMBRADO As String
    ''' <summary>
    ''' ID_RECIBONET
    ''' </summary>
    Public Property RECIBONET As String
    ''' <summary>
    ''' AUDITANET
    ''' </summary>
    Public Property AUDITANET As String
    ''' <summary>
    ''' GUARDATA
    ''' </summary>
    Public Property GUARDATA As String
    ''' <summary>
    ''' CLAVE_STPS
    ''' </summary>
    Public Property CLAVE_STPS As String
    ''' <summary>
    ''' Stored column names, one per property, read by name. These are Public Const, so callers
    ''' compile the strings in; rebuild dependent assemblies after changing a value.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "num_doc"
        Public Const Sucursal As String = "txt12"
        Public Const Gerente As String = "txt13"
        Public Const Clave As String = "cve16"
        Public Const RegistroPatronal As String = "txt163"
        ''' <summary>
        ''' These columns are read as Double, so values such as the postal code and phone numbers
        ''' carry no leading zeros or formatting.
        ''' </summary>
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
        ''' From here on the column names equal the property names, apart from the lowercase
        ''' refunica and subclave.
        ''' </summary>
        Public Const NOMCOMERCIAL As String = "NOMCOMERCIAL"
        Public Const REPRESENTANTE1 As String = "REPRESENTANTE1"
        Public Const OCUPACION1 As String = "OCUPACION1"
        Public Const REPRESENTANTE2 As String = "REPRESENTANTE2"
        Public Const OCUPACION2 As String = "OCUPACION2"
        Public Const Refunica As String = "refunica"
        Public Const Subclave As String = "subclave"
        Public Const SERIE_TIMBRADO As String = "SERIE_TIMBRADO"
        Public Const ID_RECIBONET As String = "ID_RECIBONET"
        Public Const RECIBONET As String = "RECIBONET"
        Public Const AUDITANET As String = "AUDITANET"
        Public Const GUARDATA As String = "GUARDATA"
        Public Const CLAVE_STPS As String = "CLAVE_STPS"
    End Class
End Class
End Namespace
