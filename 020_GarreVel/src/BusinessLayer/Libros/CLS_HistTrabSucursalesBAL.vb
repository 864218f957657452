Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Hist Trab Sucursales" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_HistTrabSucursalesInfo.FieldNames.</summary>
Public Class CLS_HistTrabSucursalesBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Hist Trab Sucursales"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC121", "dbDET121", TemplateVersion, Campos)
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"txt288", "TEXTO", "E"},
        {"fha289", "FECHA", "E"},
        {"fha290", "FECHA", "E"},
        {"txt291", "TEXTO", "E"},
        {"cve176", "TEXTO", "E"},
        {"clave_empresa", "TEXTO", "E"}}
End Class
End Namespace
