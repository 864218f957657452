Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Clasificacion Baja" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_ClasificacionBajaInfo.FieldNames.</summary>
Public Class CLS_ClasificacionBajaBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Clasificacion Baja"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC84", "dbDET84", TemplateVersion, Campos)
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"txt169", "TEXTO", "E"},
        {"cve133", "TEXTO", "E"},
        {"cve351", "TEXTO", "E"},
        {"cve_empresa", "TEXTO", "E"}}
End Class
End Namespace
