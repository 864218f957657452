Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Empleados Subsidio" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_EmpleadosSubsidio_INFO.FieldNames.</summary>
Public Class CLS_EmpleadosSubsidio_BAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = GarreVel.DataLayer.CLS_EmpleadosSubsidio_DAL.BooKName

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, BookName, BookName & "Det", TemplateVersion, Campos)
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"RFCEmisor", "TEXTO", "E"},
        {"RFCReceptor", "TEXTO", "E"},
        {"Ejercicio", "TEXTO", "E"},
        {"Periodo", "TEXTO", "E"},
        {"MontosPe", "TEXTO", "E"}}
End Class
End Namespace
