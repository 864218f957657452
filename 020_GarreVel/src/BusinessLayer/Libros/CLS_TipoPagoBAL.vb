Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Tipo Pago" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_TipoPagoInfo.FieldNames.</summary>
Public Class CLS_TipoPagoBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Tipo Pago"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC71", "dbDET71", TemplateVersion, Campos)
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"txt132", "TEXTO", "E"},
        {"CVE_METODO", "TEXTO", "E"}}
End Class
End Namespace
