Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Ausentismo Trabajador" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_AusentismoTrabajadorInfo.FieldNames.</summary>
Public Class CLS_AusentismoTrabajadorBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Ausentismo Trabajador"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC97", "dbDET97", TemplateVersion, Campos)
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"txt191", "TEXTO", "E"},
        {"txt192", "TEXTO", "E"},
        {"txt193", "TEXTO", "E"},
        {"cve146", "TEXTO", "E"},
        {"clave_empresa", "TEXTO", "E"}}
End Class
End Namespace
