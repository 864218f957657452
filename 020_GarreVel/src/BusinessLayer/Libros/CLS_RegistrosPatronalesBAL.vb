' Builds the "registros patronales" book definition with ModLibros.Estructura. The call receives
' the assembly name, the book name, the fixed pair "dbENC128"/"dbDET128", the template version and
' the field table.
Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "registros patronales" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_RegistrosPatronalesInfo.FieldNames.</summary>
Public Class CLS_RegistrosPatronalesBAL
    ''' <summary>
    ''' Passed unchanged to ModLibros.Estructura on each call. As a Const, its value is compiled
    ''' into any other assembly that reads it.
    ''' </summary>
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "registros patronales"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC128", "dbDET128", TemplateVersion, Campos)
    End Function

    ''' <summary>
    ''' Of the twenty rows, only num154, num156 and refunica are NUMERO, and every row carries "E".
    ''' </summary>
    Private Shared ReadOnly Campos(,) As String = {
        {"txt8", "TEXTO", "E"},
        {"txt9", "TEXTO", "E"},
        {"txt10", "TEXTO", "E"},
        {"txt11", "TEXTO", "E"},
        {"cve13", "TEXTO", "E"},
        {"cve14", "TEXTO", "E"},
        {"txt319", "TEXTO", "E"},
        {"txt320", "TEXTO", "E"},
        {"txt321", "TEXTO", "E"},
        {"txt322", "TEXTO", "E"},
        {"txt323", "TEXTO", "E"},
        {"txt324", "TEXTO", "E"},
        {"num154", "NUMERO", "E"},
        {"num156", "NUMERO", "E"},
        {"txt329", "TEXTO", "E"},
        {"txt330", "TEXTO", "E"},
        {"txt331", "TEXTO", "E"},
        {"txt332", "TEXTO", "E"},
        {"txt494", "TEXTO", "E"},
        {"refunica", "NUMERO", "E"}}
End Class
End Namespace
