' Builds the "Tipo Ausentismo" book definition via ModLibros.Estructura, using the fixed pair
' "dbENC129"/"dbDET129" and a shared field table.
Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Tipo Ausentismo" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_TipoAusentismoInfo.FieldNames.</summary>
Public Class CLS_TipoAusentismoBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    ''' <summary>
    ''' The name contains a space and is passed to ModLibros.Estructura unchanged.
    ''' </summary>
    Public Const BookName As String = "Tipo Ausentismo"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC129", "dbDET129", TemplateVersion, Campos)
    End Function

    ''' <summary>
    ''' All nine rows carry "E". rubroest is the only NUMERO row, and APLICA_VARIABLE and APLICA_PTU
    ''' are TEXTO.
    ''' </summary>
    Private Shared ReadOnly Campos(,) As String = {
        {"txt14", "TEXTO", "E"},
        {"cve18", "TEXTO", "E"},
        {"cve19", "TEXTO", "E"},
        {"cve20", "TEXTO", "E"},
        {"cve21", "TEXTO", "E"},
        {"cve_empresa", "TEXTO", "E"},
        {"rubroest", "NUMERO", "E"},
        {"APLICA_VARIABLE", "TEXTO", "E"},
        {"APLICA_PTU", "TEXTO", "E"}}
End Class
End Namespace
