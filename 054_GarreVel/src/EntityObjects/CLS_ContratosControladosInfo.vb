' Holds one record with a Contrato text, the dates IniciodeContrato, FechadeInicio, FechaFinal and
' FinContrato, a worker key and name parts, two durations, a FechadeVigencia text and a
' TipodeDocumento. Every property only stores and returns its backing field, so no date order,
' duration or name is derived or checked here. FieldNames gives the column key for each property:
' fha-prefixed keys sit beside the Date properties and num-prefixed keys beside the Double ones.
Namespace EntityObjects
Public Class CLS_ContratosControladosInfo

    Private _Id As Integer
    Private _Contrato As String
    ''' <summary>
    ''' Unset Date fields start at Date.MinValue (1 January of year 1), so a reader cannot tell an
    ''' unset date from that value without other data.
    ''' </summary>
    Private _IniciodeContrato As Date
    Private _FechadeInicio As Date
    Private _FechaFinal As Date
    Private _ClaveTrabajador As String
    ''' <summary>
    ''' Duracion and DuracionIntermedia are stored independently and nothing here computes them from
    ''' the dates. For example, a FechadeInicio of 1 March and a FechaFinal of 31 March can sit
    ''' beside any Duracion value.
    ''' </summary>
    Private _Duracion As Double
    Private _DuracionIntermedia As Double
    Private _ApellidoPaterno As String
    Private _ApellidoMaterno As String
    Private _Nombre As String
    ''' <summary>
    ''' FechadeVigencia is a String, not a Date like the other dates, so it holds whatever text is
    ''' assigned and is never parsed.
    ''' </summary>
    Private _FechadeVigencia As String
    Private _TipodeDocumento As String
    ''' <summary>
    ''' FinContrato is a separate field from FechaFinal, so setting one leaves the other unchanged.
    ''' </summary>
    Private _FinContrato As Date

    ''' <summary>
    ''' Id reads 0 until it is set.
    ''' </summary>
    Public Property Id As Integer
        Get
            Return _Id 
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property

    Public Property Contrato As String
        Get
            Return _Contrato 
        End Get
        Set(ByVal value As String)
            _Contrato = value
        End Set
    End Property

    Public Property IniciodeContrato As Date
        Get
            Return _IniciodeContrato 
        End Get
        Set(ByVal value As Date)
            _IniciodeContrato = value
        End Set
    End Property

    Public Property FechadeInicio As Date
        Get
            Return _FechadeInicio 
        End Get
        Set(ByVal value As Date)
            _FechadeInicio = value
        End Set
    End Property

    Public Property FechaFinal As Date
        Get
            Return _FechaFinal 
        End Get
        Set(ByVal value As Date)
            _FechaFinal = value
        End Set
    End Property

    Public Property ClaveTrabajador As String
        Get
            Return _ClaveTrabajador 
        End Get
        Set(ByVal value As String)
            _ClaveTrabajador = value
        End Set
    End Property

    Public Property Duracion As Double
        Get
            Return _Duracion 
        End Get
        Set(ByVal value As Double)
            _Duracion = value
        End Set
    End Property

    Public Property DuracionIntermedia As Double
        Get
            Return _DuracionIntermedia 
        End Get
        Set(ByVal value As Double)
            _DuracionIntermedia = value
        End Set
    End Property

    Public Property ApellidoPaterno As String
        Get
            Return _ApellidoPaterno 
        End Get
        Set(ByVal value As String)
            _ApellidoPaterno = value
        End Set
    End Property

    Public Property ApellidoMaterno As String
        Get
            Return _ApellidoMaterno 
        End Get
        Set(ByVal value As String)
            _ApellidoMaterno = value
        End Set
    End Property

    Public Property Nombre As String
        Get
            Return _Nombre 
        End Get
        Set(ByVal value As String)
            _Nombre = value
        End Set
    End Property

    Public Property FechadeVigencia As String
        Get
            Return _FechadeVigencia 
        End Get
        Set(ByVal value As String)
            _FechadeVigencia = value
        End Set
    End Property

    Public Property TipodeDocumento As String
        Get
            Return _TipodeDocumento 
        End Get
        Set(ByVal value As String)
            _TipodeDocumento = value
        End Set
    End Property

    Public Property FinContrato As Date
        Get
            Return _FinContrato 
        End Get
        Set(ByVal value As Date)
            _FinContrato = value
        End Set
    End Property

    ''' <summary>
    ''' Each constant shares its name with a property, so renaming a property needs the matching
    ''' constant renamed to keep the pairing.
    ''' </summary>
    Public Class FieldNames

        Public Const Id As String = "Num_Doc"
        Public Const Contrato As String = "txt398"
        Public Const IniciodeContrato As String = "fha399"
        Public Const FechadeInicio As String = "fha401"
        Public Const FechaFinal As String = "fha402"
        Public Const ClaveTrabajador As String = "cve215"
        Public Const Duracion As String = "num216"
        Public Const DuracionIntermedia As String = "num217"
        Public Const ApellidoPaterno As String = "txt413"
        Public Const ApellidoMaterno As String = "txt414"
        Public Const Nombre As String = "txt415"
        ''' <summary>
        ''' This key is txt-prefixed, matching the String type of FechadeVigencia rather than the
        ''' fha keys of the Date properties.
        ''' </summary>
        Public Const FechadeVigencia As String = "txt416"
        Public Const TipodeDocumento As String = "txt487"
        Public Const FinContrato As String = "fha577"

    End Class

End Class
End Namespace
