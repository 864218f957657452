Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Causas Separacion" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_CausasSeparacionInfo.FieldNames.</summary>
Public Class CLS_CausasSeparacionBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Causas Separacion"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC200", "dbDET200", TemplateVersion, Campos)
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"cve332", "TEXTO", "E"},
        {"txt547", "TEXTO", "E"}}
End Class
End Namespace
