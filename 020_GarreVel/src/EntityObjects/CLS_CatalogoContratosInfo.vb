' Holds one contract catalog entry as plain properties, and the nested FieldNames constants give
' the column name that each property corresponds to.
Imports System.Data.SqlClient
Namespace EntityObjects
Public Class CLS_CatalogoContratosInfo

    ' <summary>
    ' Descripción de CLS_CatalogoContratos
    ' </summary>

    Public Sub New()
    End Sub

    Public Property Id() As Integer
    Public Property Descripcion() As String
    Public Property Archivo() As String
    Public Property Clave() As String
    Public Property Categoria() As Integer
    Public Property Testigo1() As String
    Public Property Direccion1() As String
    Public Property Testigo2() As String
    Public Property Direccion2() As String
    Public Property Informacion() As Integer
    Public Property Contrato_Sat() As String

        ''' <summary>
        ''' Only Descripcion, Archivo and Clave use coded column names. The other properties use
        ''' their own names as column names, and Id maps to Num_Doc as it does in the other entity
        ''' classes.
        ''' </summary>
        Public Class FieldNames
            Public Const Id = "Num_Doc"
        Public Const Descripcion = "txt29"
        Public Const Archivo = "txt30"
        Public Const Clave = "cve40"
        Public Const Categoria = "Categoria"
        Public Const Testigo1 = "Testigo1"
        Public Const Direccion1 = "Direccion1"
        Public Const Testigo2 = "Testigo2"
        Public Const Direccion2 = "Direccion2"
        Public Const Informacion = "Informacion"
        Public Const Contrato_Sat = "Contrato_Sat"
    End Class

End Class
End Namespace
