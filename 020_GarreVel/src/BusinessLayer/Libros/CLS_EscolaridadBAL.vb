Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Escolaridad" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_EscolaridadInfo.FieldNames.</summary>
Public Class CLS_EscolaridadBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Escolaridad"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC20", "dbDET20", TemplateVersion, Campos)
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"txt26", "TEXTO", "E"},
        {"cve37", "TEXTO", "E"}}
End Class
End Namespace
