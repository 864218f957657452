Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Hist Trab Turnos" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_HistTrabTurnosInfo.FieldNames.</summary>
Public Class CLS_HistTrabTurnosBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Hist Trab Turnos"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC203", "dbDET203", TemplateVersion, Campos)
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"cve353", "TEXTO", "E"}}
End Class
End Namespace
