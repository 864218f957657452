Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "RegimenDeduPerc" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_RegimenDeduPerc_INFO.FieldNames.</summary>
Public Class CLS_RegimenDeduPerc_BAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "RegimenDeduPerc"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, BookName, BookName & "Det", TemplateVersion, Campos)
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"Clave", "TEXTO", "E"},
        {"Concepto", "TEXTO", "E"},
        {"Tipo", "TEXTO", "E"},
        {"Regimen", "TEXTO", "E"},
        {"Descripcion", "TEXTO", "E"}}
End Class
End Namespace
