Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Condicionales para consultar" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_CondicionalesAcum_M_Zalbeno_INFO.FieldNames.</summary>
Public Class CLS_CondicionalesAcum_M_Zalbeno_BAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Condicionales para consultar"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, BookName, BookName & "Det", TemplateVersion, Campos)
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"Condicional", "TEXTO", "E"}}
End Class
End Namespace
