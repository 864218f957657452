' Builds the TrabAcumuladosNomina book definition via ModLibros.Estructura. It passes BookName
' twice and then BookName & "Det", so the call receives "TrabAcumuladosNomina",
' "TrabAcumuladosNomina" and "TrabAcumuladosNominaDet".
Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "TrabAcumuladosNomina" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_TrabAcumuladosNomina_INFO.FieldNames.</summary>
Public Class CLS_TrabAcumuladosNomina_BAL
    Public Const TemplateVersion As String = "1.0.0.1"
    ''' <summary>
    ''' Renaming this constant also changes the two names that GetBookStructure derives from it.
    ''' </summary>
    Public Const BookName As String = "TrabAcumuladosNomina"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, BookName, BookName & "Det", TemplateVersion, Campos)
    End Function

    ''' <summary>
    ''' Seven TEXTO rows come first, ANIO included, followed by twelve NUMERO rows, one per month
    ''' from ENERO to DICIEMBRE in calendar order. All nineteen rows carry "E".
    ''' </summary>
    Private Shared ReadOnly Campos(,) As String = {
        {"CLAVE_TRABAJADOR", "TEXTO", "E"},
        {"RFC_TRABAJADOR", "TEXTO", "E"},
        {"CLAVE_SAT", "TEXTO", "E"},
        {"EMPRESA", "TEXTO", "E"},
        {"ANIO", "TEXTO", "E"},
        {"CLAVE_CONCEPTO", "TEXTO", "E"},
        {"TIPO", "TEXTO", "E"},
        {"ENERO", "NUMERO", "E"},
        {"FEBRERO", "NUMERO", "E"},
        {"MARZO", "NUMERO", "E"},
        {"ABRIL", "NUMERO", "E"},
        {"MAYO", "NUMERO", "E"},
        {"JUNIO", "NUMERO", "E"},
        {"JULIO", "NUMERO", "E"},
        {"AGOSTO", "NUMERO", "E"},
        {"SEPTIEMBRE", "NUMERO", "E"},
        {"OCTUBRE", "NUMERO", "E"},
        {"NOVIEMBRE", "NUMERO", "E"},
        {"DICIEMBRE", "NUMERO", "E"}}
End Class
End Namespace
