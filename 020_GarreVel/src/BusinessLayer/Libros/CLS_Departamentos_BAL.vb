' Declares the Departamentos book on header table dbENC2 and detail table dbDET2, forwarding its
' name, those tables, the template version and the field list to ModLibros.Estructura.
Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Departamentos" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_DepartamentosInfo.FieldNames.</summary>
Public Class CLS_Departamentos_BAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Departamentos"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC2", "dbDET2", TemplateVersion, Campos)
    End Function

    ''' <summary>
    ''' Only refunica and FACTOR_SD are NUMERO; all other fields, including clave_empresa and
    ''' conceptos, are TEXTO.
    ''' </summary>
    Private Shared ReadOnly Campos(,) As String = {
        {"txt2", "TEXTO", "E"},
        {"cve3", "TEXTO", "E"},
        {"cve4", "TEXTO", "E"},
        {"txt3", "TEXTO", "E"},
        {"txt567", "TEXTO", "E"},
        {"clave_empresa", "TEXTO", "E"},
        {"refunica", "NUMERO", "E"},
        {"clave_supervisor", "TEXTO", "E"},
        {"CVE_DIVISION", "TEXTO", "E"},
        {"conceptos", "TEXTO", "E"},
        {"FACTOR_SD", "NUMERO", "E"}}
End Class
End Namespace
