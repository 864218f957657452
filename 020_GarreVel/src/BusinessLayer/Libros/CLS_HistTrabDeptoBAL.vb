Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Hist Trab Depto" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_HistTrabDeptoInfo.FieldNames.</summary>
Public Class CLS_HistTrabDeptoBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Hist Trab Depto"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC123", "dbDET123", TemplateVersion, Campos)
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"txt297", "TEXTO", "E"},
        {"fha298", "FECHA", "E"},
        {"fha299", "FECHA", "E"},
        {"txt300", "TEXTO", "E"},
        {"cve178", "TEXTO", "E"},
        {"clave_empresa", "TEXTO", "E"}}
End Class
End Namespace
