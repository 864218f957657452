' Two books share these four fields and the template version. One is IncapacidadesNomina on tables
' IncapacidadesNomina and IncapacidadesNominaDet; the other is an _INV copy.
Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "IncapacidadesNomina" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_IncapacidadesNomina_INFO.FieldNames.</summary>
Public Class CLS_IncapacidadesNomina_BAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "IncapacidadesNomina"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, BookName, BookName & "Det", TemplateVersion, Campos)
    End Function

    ''' <summary>
    ''' The _INV book and its header table are named "IncapacidadesNomina_INV", and its detail table
    ''' is "IncapacidadesNomina_INV_Det", with an underscore the plain detail table lacks.
    ''' </summary>
    Public Function GetBookStructureINV(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName & "_INV", BookName & "_INV", BookName & "_INV_Det", TemplateVersion, Campos)
    End Function

    ''' <summary>
    ''' DiasIncapacidad and ImporteMonetario are NUMERO, and the other two fields are TEXTO. Editing
    ''' this list changes both books.
    ''' </summary>
    Private Shared ReadOnly Campos(,) As String = {
        {"IdComplementoNomina", "TEXTO", "E"},
        {"TipoIncapacidad", "TEXTO", "E"},
        {"DiasIncapacidad", "NUMERO", "E"},
        {"ImporteMonetario", "NUMERO", "E"}}
End Class
End Namespace
