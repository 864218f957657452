Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Entidad Federativa" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_EntidadFederativaInfo.FieldNames.</summary>
Public Class CLS_EntidadFederativaBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Entidad Federativa"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC194", "dbDET194", TemplateVersion, Campos)
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"cve269", "TEXTO", "E"},
        {"txt534", "TEXTO", "E"},
        {"cve270", "TEXTO", "E"},
        {"porcentaje", "NUMERO", "E"},
        {"PAIS", "TEXTO", "E"},
        {"PAIS_SAT", "TEXTO", "E"},
        {"Edo_SAT", "TEXTO", "E"}}
End Class
End Namespace
