' Holds one record of extra per-document data as a flat set of auto-properties. A nested class of
' string constants gives the column name behind each property, so each column's spelling is
' written once and can be referenced through the constant with the property's name.
Namespace EntityObjects
    Public Class CLS_DatosExtrasInfo
        ''' <summary>
        ''' Each constant is the column name for the property of the same name. Id maps to
        ''' "Num_Doc", the same column name CLS_DatosNominaInfo.FieldNames.Id uses.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const [TarjetaSalud] As String = "fha153"
            Public Const Induccion As String = "txt155"
            Public Const Locker As String = "txt156"
            Public Const Referencia As String = "txt157"
            Public Const [CalcularNomina] As String = "cve121"
            Public Const [VencimientoFM3] As String = "fha535"
            Public Const [LlamarAccidente] As String = "txt536"
            Public Const [TelefonoAccidente] As String = "txt537"
            ''' <summary>
            ''' Where the column has no descriptive name, the constant and its matching property
            ''' keep the raw column name as it stands.
            ''' </summary>
            Public Const txt538 As String = "txt538"
            Public Const txt588 As String = "txt588"
            Public Const txt590 As String = "txt590"
            Public Const txt592 As String = "txt592"
            Public Const txt594 As String = "txt594"
            Public Const txt596 As String = "txt596"
            Public Const num341 As String = "num341"
            Public Const num342 As String = "num342"
            Public Const num343 As String = "num343"
            Public Const num344 As String = "num344"
            Public Const PorcentajeBeneficiario4 As String = "num345"
            Public Const fha598 As String = "fha598"
            Public Const num346 As String = "num346"
            Public Const OmiteCalculo As String = "OMITE_CALCULO"
            Public Const VigTarjeta As String = "vig_tarjeta"
            Public Const CorreoElectronico As String = "correo_electronico"
        End Class

        ''' <summary>
        ''' Integer, Double and Date properties are value types, so on a new instance any field left
        ''' unassigned reads 0 or Date.MinValue rather than Nothing.
        ''' </summary>
        Public Property Id As Integer
        Public Property TarjetaSalud As Date
        Public Property Induccion As String
        Public Property Locker As String
        Public Property Referencia As String
        Public Property CalcularNomina As String
        Public Property VencimientoFM3 As Date
        Public Property LlamarAccidente As String
        Public Property TelefonoAccidente As String
        Public Property txt538 As String
        Public Property txt588 As String
        Public Property txt590 As String
        Public Property txt592 As String
        Public Property txt594 As String
        Public Property txt596 As String
        Public Property num341 As Double
        Public Property num342 As Double
        Public Property num343 As Double
        Public Property num344 As Double
        Public Property fha598 As Date
        Public Property num346 As Double
        ''' <summary>
        ''' OmiteCalculo and VigTarjeta are Integer, so their column values must convert to whole
        ''' numbers.
        ''' </summary>
        Public Property OmiteCalculo As Integer
        Public Property VigTarjeta As Integer
        Public Property CorreoElectronico As String
    End Class
End Namespace
