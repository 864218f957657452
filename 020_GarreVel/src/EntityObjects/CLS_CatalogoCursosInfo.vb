' Holds a course catalog header and its per-department detail rows as two entity classes, and the
' header owns a list of detail objects through Detalle. Each class has its own nested FieldNames
' that maps its properties to coded column names. Both classes map Id to the same Num_Doc name, so
' a column name lookup has to go through the correct class.
Imports System.Data.SqlClient
Namespace EntityObjects
Public Class CLS_CatalogoCursosInfo

    ' <summary>
    ' Descripción de CLS_CatalogoCursos
    ' </summary>

    Public Sub New()
    End Sub

    Public Property Id() As Integer
    Public Property ClaveCurso() As String
    Public Property Descripcion() As String
    Public Property TipoCurso() As String
    Public Property Obligatorio() As String
    ''' <summary>
    ''' Puesto maps to a cve-prefixed column, as ClaveCurso does, and is not stored under a txt one,
    ''' even though it is a String.
    ''' </summary>
    Public Property Puesto() As String
    Public Property Requisitos() As String
    Public Property ValorCurricular() As String
    Public Property CupoMinimo() As Double
    Public Property CupoMaximo() As Double
    Public Property Objetivo() As String
    Public Property Dirigidoa() As String
    Public Property Temario() As String
    Public Property RecursosNecesarios() As Double
    Public Property Conocimientos() As Double
    ''' <summary>
    ''' Detalle stays Nothing until it is assigned, because the constructor does not create the
    ''' list.
    ''' </summary>
    Public Property Detalle() As List(Of CLS_CatalogoCursosDETInfo)

        Public Class FieldNames
            Public Const Id = "Num_Doc"
        Public Const ClaveCurso = "cve222"
        Public Const Descripcion = "txt427"
        Public Const TipoCurso = "txt428"
        Public Const Obligatorio = "txt429"
        Public Const Puesto = "cve223"
        Public Const Requisitos = "txt430"
        Public Const ValorCurricular = "txt431"
        Public Const CupoMinimo = "num223"
        Public Const CupoMaximo = "num224"
        Public Const Objetivo = "txt432"
        Public Const Dirigidoa = "txt433"
        Public Const Temario = "txt434"
        Public Const RecursosNecesarios = "num241"
        Public Const Conocimientos = "num233"
    End Class

End Class

''' <summary>
''' One detail row for a course, made of a department code and a Requerido flag that is held as
''' text.
''' </summary>
Public Class CLS_CatalogoCursosDETInfo
    ' <summary>
    ' Descripción de CLS_CatalogoCursos
    ' </summary>

    Public Sub New()
    End Sub

    Public Property Id() As Integer
    Public Property Departamento() As String
    Public Property Requerido() As String

    ''' <summary>
    ''' These names are kept apart from the header's FieldNames, so detail columns are looked up as
    ''' CLS_CatalogoCursosDETInfo.FieldNames.
    ''' </summary>
    Public Class FieldNames
        Public Const Id = "Num_Doc"
        Public Const Departamento = "cve224"
        Public Const Requerido = "txt435"
    End Class

End Class
End Namespace
