' Builds the "Tipos Nomina" book definition via ModLibros.Estructura with the literal pair
' "dbENC46"/"dbDET46". Its single field table uses the third column to split the rows into two
' groups.
Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Tipos Nomina" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_TiposNominaInfo.FieldNames: desde cve64, los del periodo (detalle dbDET46).</summary>
Public Class CLS_TiposNominaBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Tipos Nomina"

    ''' <summary>
    ''' Only the assembly name varies between calls, and every other argument is fixed here.
    ''' </summary>
    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC46", "dbDET46", TemplateVersion, Campos)
    End Function

    ''' <summary>
    ''' The twelve rows up to BLOQUEAAANT carry "E", and the fifteen from cve64 on carry "D". Each
    ''' row's type comes from the type column, not from the name prefix. For example, fha62 and
    ''' fha63 are FECHA, while every "D" row is TEXTO, fha64 and num48 included.
    ''' </summary>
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
        {"cve64", "TEXTO", "D"},
        {"fha64", "TEXTO", "D"},
        {"fha65", "TEXTO", "D"},
        {"num48", "TEXTO", "D"},
        {"num49", "TEXTO", "D"},
        {"txt388", "TEXTO", "D"},
        {"num280", "TEXTO", "D"},
        {"num281", "TEXTO", "D"},
        {"fha538", "TEXTO", "D"},
        {"fha539", "TEXTO", "D"},
        {"Ejercicio", "TEXTO", "D"},
        {"Bisiesto", "TEXTO", "D"},
        {"Dias_Bim", "TEXTO", "D"},
        {"Cerrado_Omitir", "TEXTO", "D"},
        {"Fecha_Pago", "TEXTO", "D"}}
End Class
End Namespace
