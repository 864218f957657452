' Declares the ComplementosError book. GetBookStructure passes ModLibros.Estructura the book name,
' a header table named like the book ("ComplementosError"), a detail table with "Det" appended
' ("ComplementosErrorDet"), the template version and the field list below.
Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "ComplementosError" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_ComplementosError_INFO.FieldNames.</summary>
Public Class CLS_ComplementosError_BAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "ComplementosError"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, BookName, BookName & "Det", TemplateVersion, Campos)
    End Function

    ''' <summary>
    ''' Each row is field name, type and "E". All eleven fields are declared TEXTO, including
    ''' FechaEmision, FechaPago, FechaInicial, FechaFinal, Ejercicio and Periodo, so none of them is
    ''' typed FECHA or NUMERO.
    ''' </summary>
    Private Shared ReadOnly Campos(,) As String = {
        {"RFCEmisor", "TEXTO", "E"},
        {"RFCReceptor", "TEXTO", "E"},
        {"UUID", "TEXTO", "E"},
        {"VersionComplemento", "TEXTO", "E"},
        {"FechaEmision", "TEXTO", "E"},
        {"FechaPago", "TEXTO", "E"},
        {"FechaInicial", "TEXTO", "E"},
        {"FechaFinal", "TEXTO", "E"},
        {"Ejercicio", "TEXTO", "E"},
        {"Periodo", "TEXTO", "E"},
        {"Bitacora", "TEXTO", "E"}}
End Class
End Namespace
