' Holds one row of CLS_ListadoContratosInfo.Detalle: start and end dates, a duration, a numeric
' Contrato value, and text fields for key and type. Each property stores exactly what it is given.
' The class never computes Duracion from the two dates and never checks that FindeContrato falls
' on or after FechaInicial, so any such rule belongs to the caller.
Namespace EntityObjects
    Public Class CLS_ListadoContratosDETInfo
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const FechaInicial As String = "fha481"
            Public Const Descripcion As String = "txt482"
            Public Const FindeContrato As String = "fha483"
            Public Const Duracion As String = "num268"
            Public Const Contrato As String = "num269"
            ''' <summary>
            ''' ClavedeContrato uses a txt column name, while the other Clave properties in these
            ''' entities use cve names. It is still a String property.
            ''' </summary>
            Public Const ClavedeContrato As String = "txt485"
            Public Const TipodeContrato As String = "txt486"
        End Class
        Private _Id As Integer
        Public Property Id() As Integer
            Get
                Return _Id
            End Get
            Set(ByVal Value As Integer)
                _Id = Value
            End Set
        End Property
        Private _FechaInicial As Date
        Public Property FechaInicial() As Date
            Get
                Return _FechaInicial
            End Get
            Set(ByVal Value As Date)
                _FechaInicial = Value
            End Set
        End Property
        Private _Descripcion As String
        Public Property Descripcion() As String
            Get
                Return _Descripcion
            End Get
            Set(ByVal Value As String)
                _Descripcion = Value
            End Set
        End Property
        ''' <summary>
        ''' An unset end date reads as Date.MinValue, not Nothing, just like FechaInicial.
        ''' </summary>
        Private _FindeContrato As Date
        Public Property FindeContrato() As Date
            Get
                Return _FindeContrato
            End Get
            Set(ByVal Value As Date)
                _FindeContrato = Value
            End Set
        End Property
        Private _Duracion As Double
        Public Property Duracion() As Double
            Get
                Return _Duracion
            End Get
            Set(ByVal Value As Double)
                _Duracion = Value
            End Set
        End Property
        ''' <summary>
        ''' Contrato is numeric, unlike the text ClavedeContrato and TipodeContrato, and it reads as
        ''' 0 when unset.
        ''' </summary>
        Private _Contrato As Double
        Public Property Contrato() As Double
            Get
                Return _Contrato
            End Get
            Set(ByVal Value As Double)
                _Contrato = Value
            End Set
        End Property
        Private _ClavedeContrato As String
        Public Property ClavedeContrato() As String
            Get
                Return _ClavedeContrato
            End Get
            Set(ByVal Value As String)
                _ClavedeContrato = Value
            End Set
        End Property
        Private _TipodeContrato As String
        Public Property TipodeContrato() As String
            Get
                Return _TipodeContrato
            End Get
            Set(ByVal Value As String)
                _TipodeContrato = Value
            End Set
        End Property
    End Class
End Namespace
