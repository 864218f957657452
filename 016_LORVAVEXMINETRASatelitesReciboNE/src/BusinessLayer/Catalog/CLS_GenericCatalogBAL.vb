Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.DataLayer.Catalog

Namespace BusinessLayer.Catalog

    ''' <summary>
    ''' Clase que sirve como contenedor de los datos de Generic Catalog
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CLS_GenericCatalogBAL

#Region "Variables Privadas"
        ''' <summary>
        ''' Cache of loaded catalogs, one DataTable per book name, kept for the life of this
        ''' instance.
        ''' </summary>
        Private dataSetCatalogos As New DataSet
        Private ClsGenericDAL As New CLS_GenericCatalogDAL

#End Region

#Region "Funciones Públicas"
        Public Function VerifiValue(ByVal BookName As String, ByVal Field As String, _
                                    ByVal Clave As String) As Boolean
            ' A book is loaded only once per instance, so later calls with a different Field reuse
            ' the table loaded with the first Field.
            If Not CatalogExist(BookName) Then
                'Obtener catalogo
                GetCatalog(BookName, Field)
            End If

            'Buscar el valor dentro del catalogo
            Return ExistValueField(BookName, Field, Clave)
        End Function

#End Region

#Region "Funciones Privadas"
        Private Sub GetCatalog(ByVal BookName As String, _
                               ByVal Field As String)
            'Obtener el catogo del sat
            Dim dataTableCatalogo As DataTable = ClsGenericDAL.GetValuesCatalogSAT(BookName, Field)
            ' The table is named after the book so CatalogExist can find it later; adding a second
            ' table with the same name would throw.
            dataTableCatalogo.TableName = BookName
            'Agregar el catalogo obtenido
            dataSetCatalogos.Tables.Add(dataTableCatalogo)
        End Sub

        Private Function CatalogExist(ByVal bookName) As Boolean
            'Verificar si el catalogo existe en la coleccion
            Return dataSetCatalogos.Tables.Contains(CStr(bookName))
        End Function

        ''' <summary>
        ''' Single quotes in Clave are doubled so the key cannot end the filter literal. Field must
        ''' name a column of the loaded table.
        ''' </summary>
        Private Function ExistValueField(ByVal BookName As String, _
                                   ByVal Field As String, ByVal Clave As String) As Boolean
            'Buscar el valor dentro del catalogo
            Dim rows() As DataRow = dataSetCatalogos.Tables(BookName).Select(String.Format("{0} = '{1}'", _
                                                                      Field, Replace(Clave, "'", "''")), "", DataViewRowState.CurrentRows)

            'Si el valor existe
            Return (Not rows Is Nothing AndAlso rows.Length > 0)
        End Function

#End Region

    End Class

End Namespace
