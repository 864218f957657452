' Holds one header record and its list of detail rows as plain in-memory values, with each
' property reading and writing its backing field unchanged. Each class nests a FieldNames class of
' string constants that give the storage column name for every property. Code that fills or saves
' these objects looks columns up through those constants, not through the property names. The
' header's Detalle list is the only link between the two classes, and nothing here fills, sorts or
' checks its rows.
Namespace EntityObjects
Public Class CLS_MovimientosPeriodoDETInfo
	Private _Id As Integer
	Private _Fecha As Date
	Private _Descripcion As String
	Private _Observaciones As String
	Private _Consepto As String
	Private _Cap1 As Double
	Private _Cap2 As Double
	Private _Cap3 As Double

    Public Class FieldNames
        ''' <summary>
        ''' Both this class and the header class map Id to the same Num_Doc name, so the column name
        ''' alone cannot tell a header row from a detail row.
        ''' </summary>
        Public Const Id As String = "Num_Doc"
        Public Const Fecha As String = "fha257"
        Public Const Descripcion As String = "txt258"
        Public Const Observaciones As String = "txt259"
        Public Const Consepto As String = "cve165"
        ''' <summary>
        ''' Cap1, Cap2 and Cap3 use num128, num157 and num158, which are not consecutive, so one
        ''' column name cannot be worked out from another's number.
        ''' </summary>
        Public Const Cap1 As String = "num128"
        Public Const Cap2 As String = "num157"
        Public Const Cap3 As String = "num158"
    End Class

    Public Property Id As Integer
        Get
            Return _Id
        End Get
        Set(value As Integer)
            _Id = value
        End Set
    End Property

    ''' <summary>
    ''' If never set, Fecha keeps the Date default of midnight on 1 January of year 1, which is a
    ''' real date rather than an empty marker.
    ''' </summary>
    Public Property Fecha As Date
        Get
            Return _Fecha
        End Get
        Set(value As Date)
            _Fecha = value
        End Set
    End Property

    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            _Descripcion = value
        End Set
    End Property

    Public Property Observaciones As String
        Get
            Return _Observaciones
        End Get
        Set(value As String)
            _Observaciones = value
        End Set
    End Property

    Public Property Consepto As String
        Get
            Return _Consepto
        End Get
        Set(value As String)
            _Consepto = value
        End Set
    End Property

    Public Property Cap1 As Double
        Get
            Return _Cap1
        End Get
        Set(value As Double)
            _Cap1 = value
        End Set
    End Property

    Public Property Cap2 As Double
        Get
            Return _Cap2
        End Get
        Set(value As Double)
            _Cap2 = value
        End Set
    End Property

    Public Property Cap3 As Double
        Get
            Return _Cap3
        End Get
        Set(value As Double)
            _Cap3 = value
        End Set
    End Property
End Class

Public Class CLS_MovimientosPeriodoInfo
	Private _Id As Integer
	Private _Oculto As String
	''' <summary>
	''' This starts as Nothing because no constructor creates it, so a caller must assign a list to
	''' Detalle before adding rows.
	''' </summary>
	Private _Detalle As List(Of CLS_MovimientosPeriodoDETInfo)

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Oculto As String = "txt256"
    End Class

    Public Property Id As Integer
        Get
            Return _Id
        End Get
        Set(value As Integer)
            _Id = value
        End Set
    End Property

    Public Property Oculto As String
        Get
            Return _Oculto
        End Get
        Set(value As String)
            _Oculto = value
        End Set
    End Property

    ''' <summary>
    ''' The setter keeps the caller's list instance itself, so later changes made through that list
    ''' show through this property too.
    ''' </summary>
    Public Property Detalle As List(Of EntityObjects.CLS_MovimientosPeriodoDETInfo)
        Get
            Return _Detalle
        End Get
        Set(value As List(Of EntityObjects.CLS_MovimientosPeriodoDETInfo))
            _Detalle = value
        End Set
    End Property
End Class

End Namespace
