Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "historial de minimos" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_HistorialMinimosInfo.FieldNames.</summary>
Public Class CLS_HistorialMinimosBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "historial de minimos"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC11", "dbDET11", TemplateVersion, Campos)
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"fha17", "FECHA", "E"},
        {"num17", "NUMERO", "E"},
        {"num18", "NUMERO", "E"},
        {"num19", "NUMERO", "E"},
        {"num20", "NUMERO", "E"}}
End Class
End Namespace
