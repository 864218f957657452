Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Hist Trab Puestos" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_HistTrabPuestosInfo.FieldNames.</summary>
Public Class CLS_HistTrabPuestosBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Hist Trab Puestos"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC122", "dbDET122", TemplateVersion, Campos)
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"txt292", "TEXTO", "E"},
        {"txt293", "TEXTO", "E"},
        {"fha294", "FECHA", "E"},
        {"fha295", "FECHA", "E"},
        {"txt296", "TEXTO", "E"},
        {"cve177", "TEXTO", "E"},
        {"clave_empresa", "TEXTO", "E"}}
End Class
End Namespace
