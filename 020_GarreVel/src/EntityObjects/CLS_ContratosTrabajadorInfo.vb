' Carries one worker-contract record as plain typed properties with no logic of their own. The
' nested FieldNames class pairs each property with a field-name string through a shared
' identifier, so callers can write FieldNames.Paterno instead of the raw string.
Imports GarreVel.BaseObject
Imports System.Xml.Serialization
Namespace EntityObjects
    Public Class CLS_ContratosTrabajadorInfo
#Region "Properties"
        Public Property Id() As Integer
        Public Property ClaveTrabajador() As String
        Public Property Paterno() As String
        Public Property Materno() As String
        Public Property Nombre() As String
        Public Property ClaveContrato() As String
        Public Property Descripcion() As String
        Public Property FechaInicial() As Date
        Public Property Duracion() As Double
        Public Property FinContrato() As Date
        Public Property InicialSub() As String
        Public Property DescTipo() As String

#End Region
        Public Class FieldNames
            ''' <summary>
            ''' Id is the one name here not built from a prefix and a number; the other prefixes
            ''' follow the property types: cve and txt for strings, fha for dates and num for
            ''' Duracion.
            ''' </summary>
            Public Const Id As String = "Num_Doc"
            Public Const ClaveTrabajador As String = "cve207"
            Public Const Paterno As String = "txt385"
            Public Const Materno As String = "txt386"
            Public Const Nombre As String = "txt387"
            Public Const ClaveContrato As String = "cve201"
            Public Const Descripcion As String = "txt376"
            Public Const FechaInicial As String = "fha377"
            Public Const Duracion As String = "num186"
            Public Const FinContrato As String = "fha378"
            Public Const InicialSub As String = "cve204"
            Public Const DescTipo As String = "txt381"
        End Class
    End Class
End Namespace
