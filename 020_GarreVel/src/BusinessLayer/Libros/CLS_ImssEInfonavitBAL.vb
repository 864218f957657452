' Declares the Imss e Infonavit book on header table dbENC70 and detail table dbDET70.
' GetBookStructure passes the book name, those tables, the template version and the field list to
' ModLibros.Estructura.
Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Imss e Infonavit" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_ImssEInfonavitInfo.FieldNames.</summary>
Public Class CLS_ImssEInfonavitBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Imss e Infonavit"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC70", "dbDET70", TemplateVersion, Campos)
    End Function

    ''' <summary>
    ''' There are three FECHA fields (fha114, fha115, fecha_mov_inf) and four NUMERO fields (num71
    ''' to num73, tipo_mov_inf). The rest, JORNADA included, are TEXTO.
    ''' </summary>
    Private Shared ReadOnly Campos(,) As String = {
        {"txt106", "TEXTO", "E"},
        {"txt107", "TEXTO", "E"},
        {"txt108", "TEXTO", "E"},
        {"txt109", "TEXTO", "E"},
        {"txt110", "TEXTO", "E"},
        {"txt111", "TEXTO", "E"},
        {"txt112", "TEXTO", "E"},
        {"txt113", "TEXTO", "E"},
        {"fha114", "FECHA", "E"},
        {"fha115", "FECHA", "E"},
        {"txt116", "TEXTO", "E"},
        {"txt117", "TEXTO", "E"},
        {"num71", "NUMERO", "E"},
        {"num72", "NUMERO", "E"},
        {"num73", "NUMERO", "E"},
        {"tipo_mov_inf", "NUMERO", "E"},
        {"fecha_mov_inf", "FECHA", "E"},
        {"JORNADA", "TEXTO", "E"}}
End Class
End Namespace
