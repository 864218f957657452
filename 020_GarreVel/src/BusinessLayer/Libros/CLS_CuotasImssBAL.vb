' Declares the Cuotas Imss book, kept in header table dbENC14 and detail table dbDET14.
' GetBookStructure forwards the book name, those two tables, the template version and the field
' list to ModLibros.Estructura and returns what it builds.
Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Cuotas Imss" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_CuotasImssInfo.FieldNames.</summary>
Public Class CLS_CuotasImssBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Cuotas Imss"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC14", "dbDET14", TemplateVersion, Campos)
    End Function

    ''' <summary>
    ''' Each row is field name, type and "E". fha20 is the only FECHA field, and the sixteen fields
    ''' after it (num26 to num40, then num335) are all NUMERO. The rows go to ModLibros.Estructura
    ''' in this order.
    ''' </summary>
    Private Shared ReadOnly Campos(,) As String = {
        {"fha20", "FECHA", "E"},
        {"num26", "NUMERO", "E"},
        {"num27", "NUMERO", "E"},
        {"num28", "NUMERO", "E"},
        {"num29", "NUMERO", "E"},
        {"num30", "NUMERO", "E"},
        {"num31", "NUMERO", "E"},
        {"num32", "NUMERO", "E"},
        {"num33", "NUMERO", "E"},
        {"num34", "NUMERO", "E"},
        {"num35", "NUMERO", "E"},
        {"num36", "NUMERO", "E"},
        {"num37", "NUMERO", "E"},
        {"num38", "NUMERO", "E"},
        {"num39", "NUMERO", "E"},
        {"num40", "NUMERO", "E"},
        {"num335", "NUMERO", "E"}}
End Class
End Namespace
