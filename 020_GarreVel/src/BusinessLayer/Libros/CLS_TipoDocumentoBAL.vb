Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Tipo Documento" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_TipoDocumentoInfo.FieldNames.</summary>
Public Class CLS_TipoDocumentoBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Tipo Documento"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "", "", TemplateVersion, Campos)
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"cve217", "TEXTO", "E"},
        {"txt403", "TEXTO", "E"}}
End Class
End Namespace
