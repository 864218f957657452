Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Conceptos Excentos" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_ConceptosExcentosInfo.FieldNames.</summary>
Public Class CLS_ConceptosExcentosBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Conceptos Excentos"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC65", "dbDET65", TemplateVersion, Campos)
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"txt88", "TEXTO", "E"},
        {"txt89", "TEXTO", "E"},
        {"cve106", "TEXTO", "E"},
        {"TIPO", "TEXTO", "E"}}
End Class
End Namespace
