Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "parametros" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_ParametrosDAL (los que guarda).</summary>
Public Class CLS_ParametrosBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "parametros"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC45", "dbDET45", TemplateVersion, Campos)
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"cve65", "NUMERO", "E"},
        {"cve66", "NUMERO", "E"},
        {"cve67", "NUMERO", "E"},
        {"cve68", "NUMERO", "E"},
        {"cve69", "NUMERO", "E"},
        {"cve70", "NUMERO", "E"},
        {"cve71", "NUMERO", "E"},
        {"cve72", "NUMERO", "E"},
        {"cve73", "NUMERO", "E"},
        {"Mes_Contable", "TEXTO", "E"}}
End Class
End Namespace
