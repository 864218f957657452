Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Tipos Nomina" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_TiposNominaInfo.FieldNames.</summary>
Public Class CLS_TiposNominaBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Tipos Nomina"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC46", "dbDET46", TemplateVersion, Campos)
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"txt60", "TEXTO", "E"},
        {"txt61", "TEXTO", "E"},
        {"fha62", "FECHA", "E"},
        {"fha63", "FECHA", "E"},
        {"cve63", "TEXTO", "E"},
        {"CATEGORIA", "TEXTO", "E"},
        {"clave_empresa", "TEXTO", "E"},
        {"refunica", "NUMERO", "E"},
        {"tabla_ispt", "TEXTO", "E"},
        {"BLOQUEACAL", "TEXTO", "E"},
        {"BLOQUEATIPO", "TEXTO", "E"},
        {"BLOQUEAAANT", "TEXTO", "E"},
        {"cve64", "TEXTO", "E"},
        {"fha64", "TEXTO", "E"},
        {"fha65", "TEXTO", "E"},
        {"num48", "TEXTO", "E"},
        {"num49", "TEXTO", "E"},
        {"txt388", "TEXTO", "E"},
        {"num280", "TEXTO", "E"},
        {"num281", "TEXTO", "E"},
        {"fha538", "TEXTO", "E"},
        {"fha539", "TEXTO", "E"},
        {"Ejercicio", "TEXTO", "E"},
        {"Bisiesto", "TEXTO", "E"},
        {"Dias_Bim", "TEXTO", "E"},
        {"Cerrado_Omitir", "TEXTO", "E"},
        {"Fecha_Pago", "TEXTO", "E"}}
End Class
End Namespace
