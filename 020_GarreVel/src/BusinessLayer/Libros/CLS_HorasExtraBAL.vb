Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Horas Extra" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_HorasExtraInfo.FieldNames.</summary>
Public Class CLS_HorasExtraBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Horas Extra"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC196", "dbDET196", TemplateVersion, Campos)
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"cve312", "TEXTO", "E"},
        {"cve313", "TEXTO", "E"},
        {"clave_empresa", "TEXTO", "E"}}
End Class
End Namespace
