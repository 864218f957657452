' Builds the "Tipos Finiquitos" book definition via ModLibros.Estructura, passing the literal pair
' "dbENC199"/"dbDET199", the template version and a shared field table.
Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Tipos Finiquitos" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_TiposFiniquitosInfo.FieldNames.</summary>
Public Class CLS_TiposFiniquitosBAL
    ''' <summary>
    ''' Passed unchanged on each GetBookStructure call.
    ''' </summary>
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Tipos Finiquitos"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC199", "dbDET199", TemplateVersion, Campos)
    End Function

    ''' <summary>
    ''' Two TEXTO rows, cve331 and txt546, are followed by seven NUMERO rows numbered num317 to
    ''' num323 without a gap. All nine carry "E".
    ''' </summary>
    Private Shared ReadOnly Campos(,) As String = {
        {"cve331", "TEXTO", "E"},
        {"txt546", "TEXTO", "E"},
        {"num317", "NUMERO", "E"},
        {"num318", "NUMERO", "E"},
        {"num319", "NUMERO", "E"},
        {"num320", "NUMERO", "E"},
        {"num321", "NUMERO", "E"},
        {"num322", "NUMERO", "E"},
        {"num323", "NUMERO", "E"}}
End Class
End Namespace
