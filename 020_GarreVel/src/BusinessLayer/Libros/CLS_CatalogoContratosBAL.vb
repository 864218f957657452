Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Catalogo Contratos" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_CatalogoContratosDAL (los que guarda).</summary>
Public Class CLS_CatalogoContratosBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Catalogo Contratos"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC23", "dbDET23", TemplateVersion, Campos)
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"Clave", "CLAVE", "E"},
        {"Descripcion", "TEXTO", "E"}}
End Class
End Namespace
