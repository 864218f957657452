Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Tablas Art113 Y115" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_TablasArt113Y115Info.FieldNames.</summary>
Public Class CLS_TablasArt113Y115BAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Tablas Art113 Y115"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC63", "dbDET63", TemplateVersion, Campos)
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"txt67", "TEXTO", "E"},
        {"cve74", "TEXTO", "E"},
        {"num50", "NUMERO", "E"}}
End Class
End Namespace
