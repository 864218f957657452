' Describes a training course and its detail rows. CLS_CursosCapacitacion2Info holds the course
' header fields. Its detalle list carries CLS_CursosCapacitacion2DETInfo items, each pairing a
' Departamentos value with a Puesto value. Each class has its own FieldNames constants; the
' header's constants cover every property except detalle, so the list is handled apart from the
' named fields.
Imports GarreVel.BaseObject
Imports System.Xml.Serialization
Namespace EntityObjects
    ''' <summary>
    ''' Has no Id of its own; a row belongs to a course only through its place in that course's
    ''' detalle list.
    ''' </summary>
    Public Class CLS_CursosCapacitacion2DETInfo

#Region "Properties"
        Public Property Departamentos() As String
        Public Property Puesto() As String
#End Region
        Public Class FieldNames
            Public Const Departamentos As String = "cve47"
            Public Const Puesto As String = "cve48"
        End Class
    End Class

    Public Class CLS_CursosCapacitacion2Info

#Region "Properties"
        Public Property Id() As Integer
        Public Property Descripcion() As String
        Public Property Requisitos() As String
        Public Property ValorCurricular() As String
        Public Property Clave() As String
        Public Property Tipo() As String
        Public Property Obligatorio() As String
        Public Property CupoMinimo() As Double
        Public Property CupoMaximo() As Double
        Public Property Conocimientos() As Double
        Public Property Observaciones() As String
        Public Property RecursosNecesarios() As Double
        ''' <summary>
        ''' Starts as Nothing, since nothing here creates the list; callers must assign one before
        ''' adding rows.
        ''' </summary>
        Public Property detalle() As List(Of CLS_CursosCapacitacion2DETInfo)
#End Region
        Public Class FieldNames
            Public Const Id As String = "num_doc"
            Public Const Descripcion As String = "txt34"
            Public Const Requisitos As String = "txt35"
            Public Const ValorCurricular As String = "txt36"
            Public Const Clave As String = "cve44"
            Public Const Tipo As String = "cve45"
            Public Const Obligatorio As String = "cve46"
            Public Const CupoMinimo As String = "num41"
            Public Const CupoMaximo As String = "num42"
            Public Const Conocimientos As String = "num43"
            Public Const Observaciones As String = "txt42"
            Public Const RecursosNecesarios As String = "num44"
        End Class


    End Class
End Namespace
