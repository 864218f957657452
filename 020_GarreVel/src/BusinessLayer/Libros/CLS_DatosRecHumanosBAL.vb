' Declares the Datos de Rec Humanos book over header table dbENC76 and detail table dbDET76.
' GetBookStructure forwards the book name, those tables, the template version and its field list
' to ModLibros.Estructura.
Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Datos de Rec Humanos" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_DatosRecHumanosInfo.FieldNames.</summary>
Public Class CLS_DatosRecHumanosBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Datos de Rec Humanos"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC76", "dbDET76", TemplateVersion, Campos)
    End Function

    ''' <summary>
    ''' fha146 is the only FECHA field, num81 and estadonivel are the only NUMERO fields, and
    ''' everything else is TEXTO. The txt numbers are not contiguous (txt152 follows txt149, then
    ''' txt488 and txt586), so the names cannot be generated from a counter.
    ''' </summary>
    Private Shared ReadOnly Campos(,) As String = {
        {"txt134", "TEXTO", "E"},
        {"txt135", "TEXTO", "E"},
        {"txt136", "TEXTO", "E"},
        {"txt137", "TEXTO", "E"},
        {"txt138", "TEXTO", "E"},
        {"txt139", "TEXTO", "E"},
        {"txt140", "TEXTO", "E"},
        {"txt141", "TEXTO", "E"},
        {"txt142", "TEXTO", "E"},
        {"txt143", "TEXTO", "E"},
        {"txt144", "TEXTO", "E"},
        {"txt145", "TEXTO", "E"},
        {"fha146", "FECHA", "E"},
        {"txt147", "TEXTO", "E"},
        {"txt148", "TEXTO", "E"},
        {"txt149", "TEXTO", "E"},
        {"txt152", "TEXTO", "E"},
        {"num81", "NUMERO", "E"},
        {"txt488", "TEXTO", "E"},
        {"cve271", "TEXTO", "E"},
        {"txt586", "TEXTO", "E"},
        {"localidad", "TEXTO", "E"},
        {"cve_instituto", "TEXTO", "E"},
        {"estadonivel", "NUMERO", "E"}}
End Class
End Namespace
