' Declares the Datos de Nomina book on header table dbENC73 and detail table dbDET73.
' GetBookStructure only forwards the book name, those tables, the template version and the field
' list below to ModLibros.Estructura.
Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Datos de Nomina" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_DatosNominaInfo.FieldNames.</summary>
Public Class CLS_DatosNominaBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Datos de Nomina"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC73", "dbDET73", TemplateVersion, Campos)
    End Function

    ''' <summary>
    ''' REGIMEN_CONT is the one NUMERO field. numero_tarjeta and CLABE are declared TEXTO, so their
    ''' digits are kept as text, leading zeros included.
    ''' </summary>
    Private Shared ReadOnly Campos(,) As String = {
        {"txt123", "TEXTO", "E"},
        {"txt124", "TEXTO", "E"},
        {"txt125", "TEXTO", "E"},
        {"txt126", "TEXTO", "E"},
        {"txt127", "TEXTO", "E"},
        {"txt128", "TEXTO", "E"},
        {"txt129", "TEXTO", "E"},
        {"txt130", "TEXTO", "E"},
        {"txt131", "TEXTO", "E"},
        {"cve116", "TEXTO", "E"},
        {"cve117", "TEXTO", "E"},
        {"cve118", "TEXTO", "E"},
        {"cve119", "TEXTO", "E"},
        {"cve120", "TEXTO", "E"},
        {"banco", "TEXTO", "E"},
        {"numero_tarjeta", "TEXTO", "E"},
        {"CLABE", "TEXTO", "E"},
        {"REGIMEN_CONT", "NUMERO", "E"},
        {"TURNO_ACTUAL", "TEXTO", "E"},
        {"Clave_Esquema", "TEXTO", "E"}}
End Class
End Namespace
