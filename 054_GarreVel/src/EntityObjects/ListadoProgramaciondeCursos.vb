' Models a course-schedule document as a header with a list of detail rows.
' CLS_ListadoProgramacionCursosInfo holds a description and Detalle, and each
' CLS_ListadoProgramacionCursosDETInfo row holds one scheduled course with its dates, place, keys,
' numeric figures and status. FieldNames in each class gives the column name string for every
' scalar property.
Imports GarreVel.Listas
Imports Procesos.ProcesosClass
Imports MinetraDAL.DAC
Imports System.Data.Common
Imports System.Data.SqlClient
Namespace EntityObjects
Public Class CLS_ListadoProgramacionCursosDETInfo
    Public Property Id As Integer
    ''' <summary>
    ''' FechaInicio and FechaTermino are non-nullable Date values, so an unset one holds
    ''' Date.MinValue rather than an empty value.
    ''' </summary>
    Public Property FechaInicio As Date
    Public Property Descripcion As String
    Public Property Nombre As String
    Public Property FechaTermino As Date
    Public Property Lugar As String
    Public Property ClavedeCurso As String
    Public Property ClaveInstructor As String
    ''' <summary>
    ''' Curso is a Double mapped to a numeric column, kept apart from the string key ClavedeCurso.
    ''' </summary>
    Public Property Curso As Double
    Public Property DurHoras As Double
    Public Property DurDias As Double
    Public Property CupoMinimo As Double
    Public Property CupoMaximo As Double
    Public Property CostoInstructor As Double
    Public Property CostoxPersona As Double
    Public Property Gastos As Double
    Public Property Estatus As String


    Public Class FieldNames
        'Entidad
        Public Const Id = "Num_Doc"
        Public Const FechaInicio = "fha469"
        Public Const Descripcion = "txt470"
        Public Const Nombre = "txt471"
        Public Const FechaTermino = "fha472"
        Public Const Lugar = "txt474"
        Public Const ClavedeCurso = "cve233"
        Public Const ClaveInstructor = "cve234"
        Public Const Curso = "num248"
        Public Const DurHoras = "num249"
        Public Const DurDias = "num250"
        Public Const CupoMinimo = "num251"
        Public Const CupoMaximo = "num252"
        Public Const CostoInstructor = "num253"
        Public Const CostoxPersona = "num254"
        Public Const Gastos = "num255"
        Public Const Estatus = "txt475"
    End Class

End Class
Public Class CLS_ListadoProgramacionCursosInfo
    Public Property Id As Integer
    Public Property Descripcion0 As String
    ''' <summary>
    ''' Detalle is not listed in FieldNames and stays Nothing until a list is assigned, so detail
    ''' rows are filled separately from the header columns.
    ''' </summary>
    Public Property Detalle As List(Of CLS_ListadoProgramacionCursosDETInfo)

    Public Class FieldNames
        'Entidad
        Public Const Id = "Num_Doc"
        Public Const Descripcion0 = "txt468"
    End Class

End Class

End Namespace
