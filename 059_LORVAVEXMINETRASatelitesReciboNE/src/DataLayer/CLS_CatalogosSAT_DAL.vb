Imports System.Data.SqlClient

Namespace DataLayer

    ''' <summary>La recarga de un libro de catálogo del SAT (CLS_CatalogosSAT_BAL.SaveCatalogue): vaciar, esquema, alta masiva y folio.</summary>
    Public Class CLS_CatalogosSAT_DAL

        Public Property ConnectionString As String = CONFIG.SystemConnectionString

        Private Function Tabla(ByVal BookName As String) As String
            Dim Nombre As String = New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
            If String.IsNullOrEmpty(Nombre) Then Throw New Exception(String.Format("No existe el libro {0}.", BookName))
            Return Catalog.CLS_GenericCatalogDAL.Identificador(Nombre)
        End Function

        Public Sub TruncateTable(ByVal BookName As String)
            SqlHelper.ExecuteNonQuery(String.Format("TRUNCATE TABLE {0}", Tabla(BookName)), ConnectionString)
        End Sub

        ''' <summary>Una tabla vacía con las columnas del libro.</summary>
        Public Function GetStructure(ByVal BookName As String) As DataTable
            Return SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE 1 = 0", Tabla(BookName)), ConnectionString)
        End Function

        ''' <summary>Alta masiva de los renglones; la llave del encabezado (CVE_ENC) que no traen es su NUM_DOC.</summary>
        Public Sub BulkIns(ByVal BookName As String, ByVal Datos As DataTable)
            If Datos.Columns.Contains("CVE_ENC") Then
                For Each Fila As DataRow In Datos.Rows
                    If IsDBNull(Fila("CVE_ENC")) Then Fila("CVE_ENC") = Fila("NUM_DOC")
                Next
            End If
            Using Copia As New SqlBulkCopy(ConnectionString) With {.DestinationTableName = Tabla(BookName)}
                For Each Columna As DataColumn In Datos.Columns
                    Copia.ColumnMappings.Add(Columna.ColumnName, Columna.ColumnName)
                Next
                Copia.WriteToServer(Datos)
            End Using
        End Sub

        ''' <summary>El folio del libro queda en el último NUM_DOC cargado.</summary>
        Public Sub UpdateFolio(ByVal BookName As String, ByVal Datos As DataTable)
            SqlHelper.ExecuteNonQuery(String.Format("UPDATE dbCONF_BLOQ SET FOL_ACT = {0} WHERE DES_BLOQ = '{1}'", Datos.Rows.Count, BookName.Replace("'", "''")), ConnectionString)
        End Sub

    End Class

End Namespace
