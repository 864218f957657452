Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Centro Costos" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_CentroCostosInfo.FieldNames.</summary>
Public Class CLS_CentroCostosBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Centro Costos"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC1", "dbDET1", TemplateVersion, Campos)
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"txt1", "TEXTO", "E"},
        {"cve1", "TEXTO", "E"},
        {"cve2", "TEXTO", "E"},
        {"clave_empresa", "TEXTO", "E"},
        {"refunica", "NUMERO", "E"},
        {"CVE_FIDEICOMISO", "TEXTO", "E"}}
End Class
End Namespace
