Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "tipos de integracion" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_TiposintegracionInfo.FieldNames.</summary>
Public Class CLS_TiposintegracionBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "tipos de integracion"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC4", "dbDET4", TemplateVersion, Campos)
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"txt4", "TEXTO", "E"},
        {"cve6", "TEXTO", "E"},
        {"cve7", "TEXTO", "E"},
        {"num1", "NUMERO", "E"},
        {"clave_empresa", "TEXTO", "E"},
        {"refunica", "NUMERO", "E"},
        {"INTEGRA", "TEXTO", "E"}}
End Class
End Namespace
