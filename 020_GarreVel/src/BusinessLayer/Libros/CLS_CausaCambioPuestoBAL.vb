Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Causa Cambio Puesto" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_CausaCambioPuestoInfo.FieldNames.</summary>
Public Class CLS_CausaCambioPuestoBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Causa Cambio Puesto"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC105", "dbDET105", TemplateVersion, Campos)
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"txt229", "TEXTO", "E"},
        {"cve154", "TEXTO", "E"},
        {"cve_empresa", "TEXTO", "E"}}
End Class
End Namespace
