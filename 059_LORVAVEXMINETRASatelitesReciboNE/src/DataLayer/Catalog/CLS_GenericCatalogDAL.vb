' Clase de ReciboNETCore: lectura de un catálogo del SAT para CLS_GenericCatalogBAL.

Namespace DataLayer.Catalog
    ''' <summary>
    ''' Lee la columna Field de las filas vivas (num_doc &gt; 0) del libro de catálogo BookName (su tabla de encabezado
    ''' según CLS_MAESTRA; los catálogos SAT* tienen la tabla con el nombre del libro).
    ''' </summary>
    Public Class CLS_GenericCatalogDAL

        Public Property ConnectionString As String = CONFIG.SystemConnectionString

        Public Function GetValuesCatalogSAT(ByVal BookName As String, ByVal Field As String) As DataTable
            Try
                Dim Maestra As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = ConnectionString}
                Dim Tabla As String = Maestra.GetHeaderTableName(BookName)
                If String.IsNullOrEmpty(Tabla) Then Tabla = BookName
                Return SqlHelper.ExecuteDatatable(String.Format("SELECT {0} FROM {1} WHERE num_doc > 0", Identificador(Field), Identificador(Tabla)), ConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("GetValuesCatalogSAT {0}: {1}", BookName, ex.Message))
            End Try
        End Function

        ''' <summary>Los nombres de libro, tabla y columna son identificadores: sólo letras, dígitos y _.</summary>
        Friend Shared Function Identificador(ByVal Nombre As String) As String
            If String.IsNullOrEmpty(Nombre) OrElse Not Text.RegularExpressions.Regex.IsMatch(Nombre, "^[A-Za-z_][A-Za-z0-9_]*$") Then
                Throw New ArgumentException(String.Format("Nombre no válido: {0}", Nombre))
            End If
            Return Nombre
        End Function

    End Class
End Namespace
