Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Tipo Movimiento" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_TipoMovimientoInfo.FieldNames.</summary>
Public Class CLS_TipoMovimientoBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Tipo Movimiento"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC83", "dbDET83", TemplateVersion, Campos)
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"txt167", "TEXTO", "E"},
        {"cve131", "TEXTO", "E"}}
End Class
End Namespace
