Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Tipo Incapacidad" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_TipoIncapacidadInfo.FieldNames.</summary>
Public Class CLS_TipoIncapacidadBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Tipo Incapacidad"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC96", "dbDET96", TemplateVersion, Campos)
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"txt78", "TEXTO", "E"},
        {"cve92", "TEXTO", "E"}}
End Class
End Namespace
