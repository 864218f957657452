' Declares the dbLogsErrorNomina book. Its header table carries the book's own name, and its
' detail table adds "Det", giving dbLogsErrorNominaDet.
Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "dbLogsErrorNomina" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_LogsErrorNomina_INFO.FieldNames.</summary>
Public Class CLS_LogsErrorNomina_BAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "dbLogsErrorNomina"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, BookName, BookName & "Det", TemplateVersion, Campos)
    End Function

    ''' <summary>
    ''' All six fields are TEXTO, Fecha and IdBitacora included, so dates and ids are stored as
    ''' text.
    ''' </summary>
    Private Shared ReadOnly Campos(,) As String = {
        {"Fecha", "TEXTO", "E"},
        {"UsuarioError", "TEXTO", "E"},
        {"NombreArchivo", "TEXTO", "E"},
        {"Causa", "TEXTO", "E"},
        {"IdBitacora", "TEXTO", "E"},
        {"XmlSat", "TEXTO", "E"}}
End Class
End Namespace
