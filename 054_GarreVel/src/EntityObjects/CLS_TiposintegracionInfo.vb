' Holds a header record (CLS_TiposintegracionInfo) and its detail rows
' (CLS_TiposintegracionDETInfo), each with nested constants naming the field for every property.
' The header owns a List of detail rows through Detalle, which the constructor creates empty, so a
' new header can take rows with Detalle.Add straight away. Detail rows carry no link back to their
' header, and their only tie to it is membership in that list. All other members are plain get/set
' over private fields with no validation.
Imports System.Collections.Generic

Namespace EntityObjects
''' <summary>
''' One detail row: an Antiguedad key string, Double day counts, percentages and amounts, and an
''' Int32 Variable.
''' </summary>
Public Class CLS_TiposintegracionDETInfo

#Region " Field Names "
    ''' <summary>
    ''' These constant values are compiled into any caller that uses them, so changing one means
    ''' rebuilding those callers.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "num_doc"
        Public Const Antiguedad As String = "cve9"
        Public Const Diasdeaguinaldo As String = "num2"
        Public Const Diasvaciones As String = "num3"
        Public Const Porcentajeprima As String = "num4"
        Public Const Pextras As String = "num5"
        Public Const Pextrasdias As String = "num6"
        Public Const Factor As String = "num7"
        Public Const Cuotafija As String = "num8"
        Public Const Variable As String = "variable"
        Public Const Importe_Anual As String = "Importe_Anual"
    End Class
#End Region

#Region " Propiedades "
    Private _Id As Int32
    Public Property Id() As Int32
        Get
            Return (_Id)
        End Get
        Set(ByVal Value As Int32)
            _Id = Value
        End Set
    End Property

    Private _Antiguedad As String
    Public Property Antiguedad() As String
        Get
            Return (_Antiguedad)
        End Get
        Set(ByVal Value As String)
            _Antiguedad = Value
        End Set
    End Property

    ''' <summary>
    ''' Day and percentage values are Double and start at 0.0; nothing bounds them, so negative or
    ''' fractional entries are kept exactly as given.
    ''' </summary>
    Private _Diasdeaguinaldo As Double
    Public Property Diasdeaguinaldo() As Double
        Get
            Return (_Diasdeaguinaldo)
        End Get
        Set(ByVal Value As Double)
            _Diasdeaguinaldo = Value
        End Set
    End Property

    Private _Diasvacaciones As Double
    Public Property Diasvacaciones() As Double
        Get
            Return (_Diasvacaciones)
        End Get
        Set(ByVal Value As Double)
            _Diasvacaciones = Value
        End Set
    End Property

    Private _Porcentajeprima As Double
    Public Property Porcentajeprima() As Double
        Get
            Return (_Porcentajeprima)
        End Get
        Set(ByVal Value As Double)
            _Porcentajeprima = Value
        End Set
    End Property

    Private _Pextras As Double
    Public Property Pextras() As Double
        Get
            Return (_Pextras)
        End Get
        Set(ByVal Value As Double)
            _Pextras = Value
        End Set
    End Property

    Private _Pextrasdias As Double
    Public Property Pextrasdias() As Double
        Get
            Return (_Pextrasdias)
        End Get
        Set(ByVal Value As Double)
            _Pextrasdias = Value
        End Set
    End Property

    Private _Factor As Double
    Public Property Factor() As Double
        Get
            Return (_Factor)
        End Get
        Set(ByVal Value As Double)
            _Factor = Value
        End Set
    End Property

    Private _Cuotafija As Double
    Public Property Cuotafija() As Double
        Get
            Return (_Cuotafija)
        End Get
        Set(ByVal Value As Double)
            _Cuotafija = Value
        End Set
    End Property

    ''' <summary>
    ''' Variable is an Int32, unlike the Double values around it, so it defaults to 0 and holds only
    ''' whole numbers.
    ''' </summary>
    Private _Variable As Int32
    Public Property Variable() As Int32
        Get
            Return (_Variable)
        End Get
        Set(ByVal Value As Int32)
            _Variable = Value
        End Set
    End Property

    Private _Importe_Anual As Double
    Public Property Importe_Anual() As Double
        Get
            Return (_Importe_Anual)
        End Get
        Set(ByVal Value As Double)
            _Importe_Anual = Value
        End Set
    End Property


#End Region

End Class


''' <summary>
''' Header record whose description constant and property both use the accented name Descripción,
''' which callers must spell exactly as written.
''' </summary>
Public Class CLS_TiposintegracionInfo

#Region " Field Names "
    Public Class FieldNames
        Public Const Id As String = "num_doc"
        Public Const Descripción As String = "txt4"
        Public Const Clave As String = "cve6"
        Public Const Tipo As String = "cve7"
        Public Const CuotaFija As String = "num1"
        Public Const claveempresa As String = "clave_empresa"
        Public Const refunica As String = "refunica"
        Public Const INTEGRA As String = "INTEGRA"


    End Class
#End Region

#Region " Propiedades "
    Private _Id As Int32
    Public Property Id() As Int32
        Get
            Return (_Id)
        End Get
        Set(ByVal Value As Int32)
            _Id = Value
        End Set
    End Property

    Private _Descripción As String
    Public Property Descripción() As String
        Get
            Return (_Descripción)
        End Get
        Set(ByVal Value As String)
            _Descripción = Value
        End Set
    End Property

    Private _Clave As String
    Public Property Clave() As String
        Get
            Return (_Clave)
        End Get
        Set(ByVal Value As String)
            _Clave = Value
        End Set
    End Property

    Private _Tipo As String
    Public Property Tipo() As String
        Get
            Return (_Tipo)
        End Get
        Set(ByVal Value As String)
            _Tipo = Value
        End Set
    End Property

    ''' <summary>
    ''' CuotaFija is Int32 on the header, while Cuotafija on each detail row is Double, so the
    ''' header cannot hold a fractional amount that a row can.
    ''' </summary>
    Private _CuotaFija As Int32
    Public Property CuotaFija() As Int32
        Get
            Return (_CuotaFija)
        End Get
        Set(ByVal Value As Int32)
            _CuotaFija = Value
        End Set
    End Property

    Private _claveempresa As String
    Public Property claveempresa() As String
        Get
            Return (_claveempresa)
        End Get
        Set(ByVal Value As String)
            _claveempresa = Value
        End Set
    End Property

    ''' <summary>
    ''' refunica is Int32 here, so 0 is both its default and a valid stored value.
    ''' </summary>
    Private _refunica As Int32
    Public Property refunica() As Int32
        Get
            Return (_refunica)
        End Get
        Set(ByVal Value As Int32)
            _refunica = Value
        End Set
    End Property
    Private _INTEGRA As String
    Public Property INTEGRA() As String
        Get
            Return (_INTEGRA)
        End Get
        Set(ByVal Value As String)
            _INTEGRA = Value
        End Set
    End Property

#End Region

#Region " Relaciones "
    ''' <summary>
    ''' The getter hands out the same List instance it holds, so an Add or Remove on the returned
    ''' list changes this object's rows directly.
    ''' </summary>
    Private _Detalle As List(Of CLS_TiposintegracionDETInfo)
    Public Property Detalle() As List(Of CLS_TiposintegracionDETInfo)
        Get
            Return (_Detalle)
        End Get
        Set(ByVal Value As List(Of CLS_TiposintegracionDETInfo))
            ' The setter stores the caller's list by reference, so later changes through either
            ' reference affect both; assigning Nothing removes the constructor's guarantee and
            ' makes Detalle.Add throw NullReferenceException.
            _Detalle = Value
        End Set
    End Property
#End Region
#Region " Tipos Detalle Integración "
#End Region

    Public Sub New()

        ' Without this line, Detalle would start as Nothing, and the first Detalle.Add on a new
        ' header would throw.
        _Detalle = New List(Of CLS_TiposintegracionDETInfo)

    End Sub

End Class
End Namespace
