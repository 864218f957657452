Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Tabla Art. 114" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_TablaArt114Info.FieldNames.</summary>
Public Class CLS_TablaArt114BAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Tabla Art. 114"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC64", "dbDET64", TemplateVersion, Campos)
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"txt68", "TEXTO", "E"},
        {"cve75", "TEXTO", "E"},
        {"num51", "NUMERO", "E"}}
End Class
End Namespace
