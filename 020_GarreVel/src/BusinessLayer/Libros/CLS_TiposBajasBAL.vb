Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Tipos Bajas" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_TiposBajasInfo.FieldNames.</summary>
Public Class CLS_TiposBajasBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Tipos Bajas"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC10", "dbDET10", TemplateVersion, Campos)
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"txt16", "TEXTO", "E"},
        {"cve23", "TEXTO", "E"},
        {"cve_empresa", "TEXTO", "E"}}
End Class
End Namespace
