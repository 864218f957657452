' Holds one concept: its key, description, type and catalogue flags, plus the amounts captured for
' it. Every amount setter except Saldo rounds to two decimals. Dias, Horas, Monto and Porcentaje
' are second names for the Cap1 to Cap4 storage, so writing through either name changes the other.
' No setter checks ranges, and the constructor leaves every field at its default.
Namespace ESPIRIT.Layers.Interfases
    ''' <summary>
    ''' Clase que define las propiedades de un concepto.
    ''' </summary>
    Public Class CLS_ConceptoInfo
        ''' <summary>
        ''' GetConceptosCollection does not set this, so concepts built there keep Id 0.
        ''' </summary>
        Private _ID As Integer
        Private _CLAVE_CONCEPTO As String
        Private _descripcion As String
        ''' <summary>
        ''' The four capture slots are shared with Dias, Horas, Monto and Porcentaje.
        ''' </summary>
        Private _cap1 As Double
        Private _cap2 As Double
        Private _cap3 As Double
        Private _cap4 As Double
        Private _total As Double
        ''' <summary>
        ''' Saldo is the only amount stored without rounding.
        ''' </summary>
        Private _saldo As Double
        Private _exento As Double
        Private _gravado As Double
        ''' <summary>
        ''' Filled through TipoConcepto, which trims the value.
        ''' </summary>
        Private _tipo As String
        Private _capturado As Boolean

        ''' <summary>
        ''' Backs Orden; GetConceptosCollection fills it from the ordeninsert column.
        ''' </summary>
        Private _ordenInsert As Integer
        Private _frecuencia As String
        ''' <summary>
        ''' Integer storage for a value the query returns as numeric(18,0), so the implicit
        ''' conversion throws when that value is outside the Integer range.
        ''' </summary>
        Private _reglamento As Integer

        Private _totaliza As Boolean
        Private _impresion As Boolean

        Private _is_manejaSaldo As Boolean
        ''' <summary>
        ''' Both saldo flags are independent of the Saldo amount, and nothing in this class reads
        ''' them when Saldo is set.
        ''' </summary>
        Private _is_restaSaldo As Boolean


        Sub New()

        End Sub

        Public Property Id() As Integer
            Get
                Return Me._ID
            End Get
            Set(ByVal value As Integer)
                Me._ID = value
            End Set
        End Property

        Public Property Clave() As String
            Get
                Return Me._CLAVE_CONCEPTO
            End Get
            Set(ByVal value As String)
                Me._CLAVE_CONCEPTO = value
            End Set
        End Property

        Public Property Descripcion() As String
            Get
                Return Me._descripcion
            End Get
            Set(ByVal value As String)
                Me._descripcion = value
            End Set
        End Property

        Public Property Cap1() As Double
            Get
                Return Me._cap1
            End Get
            Set(ByVal value As Double)
                ' Math.Round with no mode rounds halves to even: 2.125 is stored as 2.12 and 2.375
                ' as 2.38.
                Me._cap1 = Math.Round(value, 2)
            End Set
        End Property

        Public Property Cap2() As Double
            Get
                Return Me._cap2
            End Get
            Set(ByVal value As Double)
                Me._cap2 = Math.Round(value, 2)
            End Set
        End Property

        Public Property Cap3() As Double
            Get
                Return Me._cap3
            End Get
            Set(ByVal value As Double)
                Me._cap3 = Math.Round(value, 2)
            End Set
        End Property

        Public Property Cap4() As Double
            Get
                Return Me._cap4
            End Get
            Set(ByVal value As Double)
                Me._cap4 = Math.Round(value, 2)
            End Set
        End Property

        Public Property Total() As Double
            Get
                Return Me._total
            End Get
            Set(ByVal Value As Double)
                ' Total is stored on its own, rounded, and is not recalculated from Cap1 to Cap4.
                Me._total = Math.Round(Value, 2)
            End Set
        End Property

        Public Property TipoConcepto() As String
            Get
                Return Me._tipo
            End Get
            Set(ByVal value As String)
                ' Trim throws a NullReferenceException for a Nothing value, so callers must pass a
                ' string; spaces at either end are removed.
                Me._tipo = value.Trim
            End Set
        End Property

        Public Property Exento() As Double
            Get
                Return Me._exento
            End Get
            Set(ByVal value As Double)
                ' Exento and Gravado are independent rounded values; nothing here keeps their sum
                ' equal to Total.
                Me._exento = Math.Round(value, 2)
            End Set
        End Property

        Public Property Gravado() As Double
            Get
                Return Me._gravado
            End Get
            Set(ByVal value As Double)
                Me._gravado = Math.Round(value, 2)
            End Set
        End Property

        Public Property Saldo() As Double
            Get
                Return Me._saldo
            End Get
            Set(ByVal value As Double)
                ' Stored exactly as given, unlike the other amounts.
                Me._saldo = value
            End Set
        End Property

        Public Property IsManejaSaldo() As Boolean
            Get
                Return Me._is_manejaSaldo
            End Get
            Set(ByVal value As Boolean)
                Me._is_manejaSaldo = value
            End Set
        End Property

        Public Property IsRestaSaldo() As Boolean
            Get
                Return Me._is_restaSaldo
            End Get
            Set(ByVal value As Boolean)
                Me._is_restaSaldo = value
            End Set
        End Property

        Public Property Orden() As Integer
            Get
                Return Me._ordenInsert
            End Get
            Set(ByVal value As Integer)
                Me._ordenInsert = value
            End Set
        End Property

        Public Property Capturado() As Boolean
            Get
                Return Me._capturado
            End Get
            Set(ByVal value As Boolean)
                Me._capturado = value
            End Set
        End Property

        Public Property Frecuencia() As String
            Get
                Return Me._frecuencia
            End Get
            Set(ByVal value As String)
                Me._frecuencia = value
            End Set
        End Property

        Public Property Reglamento() As Integer
            Get
                Return Me._reglamento
            End Get
            Set(ByVal value As Integer)
                Me._reglamento = value
            End Set
        End Property

        Public Property Impresion() As Boolean
            Get
                Return Me._impresion
            End Get
            Set(ByVal value As Boolean)
                Me._impresion = value
            End Set
        End Property

        Public Property Totaliza() As Boolean
            Get
                Return Me._totaliza
            End Get
            Set(ByVal value As Boolean)
                Me._totaliza = value
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes _cap1, the same storage as Cap1: setting Dias to 3.456 makes Cap1
        ''' return 3.46.
        ''' </summary>
        Public Property Dias() As Double
            Get
                Return Me._cap1
            End Get
            Set(ByVal value As Double)
                Me._cap1 = Math.Round(value, 2)
            End Set
        End Property

        ''' <summary>
        ''' Same storage as Cap2.
        ''' </summary>
        Public Property Horas() As Double
            Get
                Return Me._cap2
            End Get
            Set(ByVal value As Double)
                Me._cap2 = Math.Round(value, 2)
            End Set
        End Property
        ''' <summary>
        ''' Same storage as Cap3.
        ''' </summary>
        Public Property Monto() As Double
            Get
                Return Me._cap3
            End Get
            Set(ByVal value As Double)
                Me._cap3 = Math.Round(value, 2)
            End Set
        End Property
        ''' <summary>
        ''' Same storage as Cap4.
        ''' </summary>
        Public Property Porcentaje() As Double
            Get
                Return Me._cap4
            End Get
            Set(ByVal value As Double)
                Me._cap4 = Math.Round(value, 2)
            End Set
        End Property


    End Class
End Namespace
