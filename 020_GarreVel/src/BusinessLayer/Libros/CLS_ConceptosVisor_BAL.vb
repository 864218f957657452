Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "ReglasConceptosVisor" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de ReglasConceptosVisor_INFO.FieldNames.</summary>
Public Class CLS_ConceptosVisor_BAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "ReglasConceptosVisor"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, BookName, BookName & "Det", TemplateVersion, Campos)
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"Clave", "TEXTO", "E"},
        {"Concepto", "TEXTO", "E"},
        {"Padre", "TEXTO", "E"},
        {"Clase", "TEXTO", "E"},
        {"Tipo", "TEXTO", "E"},
        {"Importe", "TEXTO", "E"},
        {"Activo", "TEXTO", "E"},
        {"TipoRegimen", "TEXTO", "E"},
        {"Condicion", "TEXTO", "E"},
        {"Titulo", "TEXTO", "E"},
        {"Periodo", "TEXTO", "E"},
        {"DEPENDENCIAIMPORTE", "TEXTO", "E"}}
End Class
End Namespace
